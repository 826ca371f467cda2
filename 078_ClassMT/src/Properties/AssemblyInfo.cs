using System.Runtime.CompilerServices;

[assembly: InternalsVisibleTo("Tangram.Tests")]
