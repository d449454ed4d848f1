// The native C++ standard library pieces that Module1 names as std.* stand in the engine
// stand-in under their own namespace; "std" is an alias, so no namespace std is declared
// that would clash with Visual Basic callers' "Imports Std = System".
global using std = SOLLENIX.Engine.StandardLibrary;
