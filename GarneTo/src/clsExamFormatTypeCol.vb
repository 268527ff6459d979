''' <summary>
''' Typed collection of clsExamFormatType. Each hook below compares exact runtime types, so a
''' subclass of clsExamFormatType is rejected like any other type.
''' </summary>
Public Class clsExamFormatTypeCol
    Inherits CollectionBase

    Default Public Property Item(ByVal index As Integer) As clsExamFormatType
        Get
            ' The appropriate item is retrieved from the List object and
            ' explicitly cast to the clsExamFormatType type, then returned to the 
            ' caller.
            Return CType(List(index), clsExamFormatType)
        End Get
        Set(ByVal Value As clsExamFormatType)
            ' Replaces the item at index with the new value.
            List(index) = Value
        End Set
    End Property

    Public Function Add(ByVal value As clsExamFormatType) As Integer
        ' The Add method passes the new value to the List object.  The
        ' return value from List.Add is the index of the newly added
        ' member, so it is passed back to the caller.
        Return (List.Add(value))
    End Function

    Public Function indexof(ByVal value As clsExamFormatType) As Integer
        ' Returns the index of the passed-in value, as found by List.IndexOf.
        indexof = List.IndexOf(value)
    End Function
    Public Sub Remove(ByVal value As clsExamFormatType)
        ' Passes the item to be removed to the List object.  The 
        ' item will be removed, and all items after it will be moved up
        ' one position in the list.
        List.Remove(value)
    End Sub

    Public Function Contains(ByVal Value As clsExamFormatType) As Boolean
        Return List.Contains(Value)
    End Function

    Protected Overrides Sub OnInsert( _
        ByVal index As Integer, _
        ByVal value As Object)
        ' Override for the CollectionBase.OnInsert method.
        ' value is checked to be of type clsExamFormatType.
        If Not value.GetType() Is Type.GetType("GarneTo.clsExamFormatType") Then
            Throw New ArgumentException( _
                "Value must be of type clsExamFormatType.", "value")
        End If
    End Sub

    Protected Overrides Sub OnRemove( _
        ByVal index As Integer, _
        ByVal value As Object)
        ' Override for the CollectionBase.OnRemove method.
        ' Value is checked to be of type clsExamFormatType.
        If Not value.GetType() Is Type.GetType("GarneTo.clsExamFormatType") Then
            Throw New ArgumentException( _
                "Value must be of type clsExamFormatType.", "value")
        End If
    End Sub

    Protected Overrides Sub OnSet( _
        ByVal index As Integer, _
        ByVal oldValue As Object, _
        ByVal newValue As Object)
        ' Override for the CollectionBase.OnSet method.
        ' newValue is checked to be of type clsExamFormatType.
        If Not newValue.GetType() Is Type.GetType("GarneTo.clsExamFormatType") Then
            Throw New ArgumentException( _
                "newValue must be of type clsExamFormatType.", "newValue")
        End If
    End Sub

    Protected Overrides Sub OnValidate(ByVal value As Object)
        ' Override for the CollectionBase.OnValidate method.
        ' Value is checked to be of type clsExamFormatType.

        If Not value.GetType() Is Type.GetType("GarneTo.clsExamFormatType") Then
            Throw New ArgumentException( _
                "value must be of type clsExamFormatType.")
        End If
    End Sub

#Region "Procedures"
    ''' <summary>
    ''' Adds one entry for each exam format type, with ids 1 through 4. Entries already in the
    ''' collection are kept, so calling Load twice lists every type twice.
    ''' </summary>
    Public Sub Load()
        '====================================================
        ' Procedure	:	Load
        ' Purpose	:	Este metodo agrega todos los tipos de examen que hay al collection
        '
        ' Inputs	:   
        ' Globals   :	Ninguno
        ' Returns	:
        ' Date/Time	:	Feb 28, 2012
        ' History	:	Feb 28, 2012	-	Creacion del procedimiento
        '===============================================================================
        ' Parameters:
        '===============================================================================
        Dim objTmp As clsExamFormatType

        ' Poner la longitud del enumerador
        For iCounter As Integer = 1 To 4
            ' The loop bound has to match the cases handled in clsExamFormatType.Load. An id with
            ' no matching case is still added, but its Description stays empty.
            objTmp = New clsExamFormatType
            objTmp.Id = iCounter
            objTmp.Load()
            ' Add runs OnValidate and OnInsert, so the exact-type check applies here too.
            Add(objTmp)
            objTmp = Nothing
        Next

        objTmp = Nothing
    End Sub
#End Region
End Class
