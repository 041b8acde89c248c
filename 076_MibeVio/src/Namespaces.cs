// Namespaces that the files import and that hold none of the names they use (the indicator engine,
// laid out as Dlls\NSIndicators.dll, is 084's namespace GartaRa; 098's tracing is PelviLix.CTracing):
// declared here so that their using lines resolve.
namespace NSIndicators { }
namespace PelviLix.Tracing { }
