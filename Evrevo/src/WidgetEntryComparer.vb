' Orders widget entries by their szWidgetName member through late binding, for sorts that take an
' IComparer.
Imports System
Imports System.Collections

Public Class WidgetEntryComparer : Implements IComparer
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        If x.szWidgetName > y.szWidgetName Then Return 1
        If x.szWidgetName = y.szWidgetName Then Return 0
        If x.szWidgetName < y.szWidgetName Then Return -1
    End Function
End Class
