/*
 * Carries a channel name, a test and an integer id for an event; the constructor sets all three
 * values, and they are read-only afterwards.
 */
using System;
using Meltazo.Calibration.Valrevia.Model.Interface;

namespace StraightnessDerived.ViewModels
{
    public class TestAvailableEventArgs : EventArgs
    {
        public TestAvailableEventArgs(string channel, ITest test, int id)
        {
            Test = test;
            ChannelName = channel;
            Id = id;
        }

        public string ChannelName { get; private set; }

        public ITest Test { get; private set; }

        public int Id { get; private set; }
    }
}
