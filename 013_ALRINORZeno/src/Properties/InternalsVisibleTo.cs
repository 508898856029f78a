// The engine's tests reach its internal types (messages, device, measurement engine).
[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("ALRINORZeno.Tests")]
