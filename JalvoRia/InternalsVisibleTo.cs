// The library's tests (tests/JalvoRia.Tests) check the internal rules the workbook path
// rests on (A1 addresses, sorted lists).
[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("JalvoRia.Tests")]
