' Declares one program-wide integer array, shared through a module.
Option Strict On
Option Explicit On 

Module CarbonGlobal
    ''' <summary>
    ''' Stays Nothing until some caller assigns an array.
    ''' </summary>
    Public CustomColors() As Integer
End Module
