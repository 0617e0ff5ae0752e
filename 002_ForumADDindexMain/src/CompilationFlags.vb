' Declares one public compile-time Boolean constant, set to True.
Option Strict On
Public Module CompilationFlags
	Public Const EnableCurrentDirectoryWrapper As Boolean = True
End Module
