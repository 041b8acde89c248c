// Stand-in for Microsoft DAO, written for this project: the OleDb stand-in (stubs/OleDb, assembly
// JetOleDb) opens the same SQLite files through this stand-in's Database and Jet SQL translation.
[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("JetOleDb")]
