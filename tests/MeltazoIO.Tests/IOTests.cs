/*
 * Tests I/O helpers. It covers a reader that fills a buffer from a stream in the background and
 * raises an error event when the stream ends, and a buffered stream written by one thread while
 * another flushes and reads it. It also covers a reactor event loop with a cap on registered
 * handles, and the little-endian marshaler's conversions and argument checks.
 */
using System;
using System.IO;
using System.Threading;
using Meltazo.IO;
using Xunit;

namespace MeltazoIO.Tests
{
    public class IOTests
    {
        [Fact]
        public void ActiveReaderDecodesStreamAndReportsItsEnd()
        {
            // The stream holds exactly one Int32, so background reading reaches the end and raises
            // EndOfStreamException through ErrorOccurred.
            var source = new MemoryStream(LittleEndianMarshaler.GetBytes(0x12345678));
            Exception error = null;
            var done = new ManualResetEvent(false);
            // With the mark at 4, the handle is set once the four bytes are buffered and reset
            // when ReadInt32 consumes them, as the asserts below show.
            var reader = new ActiveBinaryReader(source) { LowWaterMark = 4 };
            // The handler records the exception and sets done, so the test can wait for it with a
            // timeout.
            reader.ErrorOccurred += (s, e) => { error = e.GetException(); done.Set(); };

            reader.StartReading(2);

            Assert.True(done.WaitOne(5000));
            Assert.IsType<EndOfStreamException>(error);
            Assert.True(reader.LowWatermarkBreachedWaitHandle.WaitOne(0));
            Assert.Equal(0x12345678, reader.ReadInt32());
            Assert.False(reader.LowWatermarkBreachedWaitHandle.WaitOne(0));
            // A reader that has already been started refuses a second StartReading.
            Assert.Throws<InvalidOperationException>(() => reader.StartReading(2));
        }

        [Fact]
        public void BufferedStreamReadsOnlyWhatItCopiesWhileAWriterRunsThroughFlushes()
        {
            var stream = new Meltazo.IO.BufferedStream();
            var chunk = new byte[] { 0xAA, 0xAA, 0xAA, 0xAA };
            var stop = false;
            // Volatile reads and writes of stop make the writer thread see the test's stop
            // request.
            var writer = new Thread(() => { while (!Volatile.Read(ref stop)) stream.Write(chunk, 0, chunk.Length); });
            writer.Start();
            var buffer = new byte[4];
            for (int i = 0; i < 200000; i++)
            {
                stream.Flush();
                // Clearing the buffer first means a Read that reports bytes it never copied leaves
                // zeros, which the check below would catch.
                Array.Clear(buffer, 0, 4);
                var read = stream.Read(buffer, 0, 4);
                Assert.InRange(read, 0, 4);
                for (int j = 0; j < read; j++) Assert.Equal(0xAA, buffer[j]);
            }
            Volatile.Write(ref stop, true);
            writer.Join();
            stream.Flush();
            // Once the writer has stopped, a final Flush leaves the stream empty.
            Assert.Equal(0, stream.Length);
        }

        [Fact]
        public void ReactorRefusesAHandleBeyondWaitAnysLimitAndKeepsRunning()
        {
            using (var reactor = new Reactor())
            {
                reactor.RunEventLoop();
                // 62 registrations are accepted and the 63rd is refused, below
                // WaitHandle.WaitAny's 64-handle limit.
                var handles = new ManualResetEvent[63];
                for (int i = 0; i < 62; i++)
                    reactor.AddHandler(handles[i] = new ManualResetEvent(false), s => { }, null);
                Assert.Throws<NotSupportedException>(() => reactor.AddHandler(handles[62] = new ManualResetEvent(false), s => { }, null));
                var ran = false;
                // Send runs the delegate through the reactor's context and returns, which shows
                // the loop survived the refused handle.
                reactor.SynchronizationContext.Send(s => ran = true, null);
                Assert.True(ran);
                foreach (var h in handles) h.Dispose();
            }
        }

        [Fact]
        public void LittleEndianMarshalerRules()
        {
            var marshaler = LittleEndianMarshaler.CreateInstance();
            // −2 is 0xFFFE, written low byte first.
            Assert.Equal(new byte[] { 0xFE, 0xFF }, marshaler.GetBytes((short)-2));
            Assert.Equal(-2L, marshaler.ToInt64(new byte[] { 0xFE, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF }, 0));
            // Reads bytes 1 and 2 only, giving 0x0201.
            Assert.Equal(0x0201, LittleEndianMarshaler.ToUInt16(new byte[] { 0, 1, 2 }, 1));
            Assert.Equal(1.5, marshaler.ToDouble(marshaler.GetBytes(1.5), 0));
            // An offset equal to the length throws ArgumentOutOfRangeException. Offset 1 leaves
            // only 3 bytes, which throws ArgumentException with a message.
            Assert.Throws<ArgumentOutOfRangeException>(() => LittleEndianMarshaler.ToInt32(new byte[4], 4));
            var tooShort = Assert.Throws<ArgumentException>(() => LittleEndianMarshaler.ToInt32(new byte[4], 1));
            Assert.False(string.IsNullOrEmpty(tooShort.Message));
        }
    }
}
