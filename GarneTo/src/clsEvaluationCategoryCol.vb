' Keeps a typed list of clsEvaluationCategory objects on top of CollectionBase and fills it from
' tblEvaluationCategory. The typed Add, indexof, Remove, Contains and Item members pass straight
' through to the inner List. Its insert, remove, set and validate hooks reject any object whose
' runtime type is not exactly clsEvaluationCategory. Load runs one query over all categories in
' use and appends one object per row.
Imports System.Data.OleDb
Imports System.Data
Imports GarneTo.clsGeneral

Public Class clsEvaluationCategoryCol
    Inherits CollectionBase

#Region "Propiedades"

#End Region

    ''' <summary>
    ''' Same filter as the single-object template, but with no Id condition and no ORDER BY, so
    ''' items arrive in whatever order the provider returns them.
    ''' </summary>
    Private wpSelectCMD As String = " SELECT " & _
                                    "   [IdEvaluationCategory] " & _
                                    " , " & _
                                    "        [Description] " & _
                                    " , " & _
                                    "        [TAG] " & _
                                    " , " & _
                                    "        [Language] " & _
                                    " FROM " & _
                                    "     tblEvaluationCategory " & _
                                    " WHERE " & _
                                    "    [OutOfUse] = FALSE " & _
                                    " AND " & _
                                    "      [TAG] NOT IN ('00', 'SM') "

    ''' <summary>
    ''' An index outside 0 to Count-1 throws from CollectionBase. The setter runs OnValidate and
    ''' OnSet before storing.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As clsEvaluationCategory
        Get
            Return CType(List(index), clsEvaluationCategory)
        End Get
        Set(ByVal value As clsEvaluationCategory)
            List(index) = value
        End Set
    End Property

#Region "Metodos de CollectionBase"

    Public Function Add(ByVal value As clsEvaluationCategory) As Integer
        Return (List.Add(value))
    End Function

    Public Function indexof(ByVal value As clsEvaluationCategory) As Integer
        Return (List.IndexOf(value))
    End Function

    Public Sub Remove(ByVal value As clsEvaluationCategory)
        List.Remove(value)
    End Sub

    Public Function Contains(ByVal Value As clsEvaluationCategory) As Boolean
        Return (List.Contains(Value))
    End Function

    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        ' The comparison is on the exact runtime type, so an instance of a subclass is rejected
        ' too. A Nothing value fails at GetType before any ArgumentException is built.
        If Not value.GetType() Is _
            System.Type.GetType("GarneTo.clsEvaluationCategory") Then
            Throw New ArgumentException _
                ("Value must be of type clsEvaluationCategory.", "value")
        End If
    End Sub

    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        If Not value.GetType() Is _
           System.Type.GetType("GarneTo.clsEvaluationCategory") Then
            Throw New ArgumentException _
                ("Value must be of type clsEvaluationCategory.", "value")
        End If
    End Sub

    Protected Overrides Sub OnSet(ByVal index As Integer, _
     ByVal oldValue As Object, ByVal newValue As Object)
        If Not newValue.GetType() Is _
         System.Type.GetType("GarneTo.clsEvaluationCategory") Then
            Throw New ArgumentException _
                ("newValue must be of type clsEvaluationCategory.", "newValue")
        End If
    End Sub

    Protected Overrides Sub OnValidate(ByVal value As Object)
        If Not value.GetType() Is _
           System.Type.GetType("GarneTo.clsEvaluationCategory") Then
            Throw New ArgumentException _
                ("value must be of type clsEvaluationCategory.")
        End If
    End Sub

#End Region

#Region "Funciones"

    ''' <summary>
    ''' Items are appended without clearing, so calling Load twice holds each category twice.
    ''' </summary>
    Public Sub Load()
        Dim cmd As OleDbCommand
        Dim connection As OleDbConnection
        Dim drResults As OleDbDataReader
        connection = New OleDbConnection(ConnectionString)
        cmd = New OleDbCommand(wpSelectCMD, connection)
        Try
            connection.Open()

            cmd.CommandType = CommandType.Text

            drResults = cmd.ExecuteReader
            With drResults
                Dim tmp As clsEvaluationCategory
                Do While .Read
                    tmp = New clsEvaluationCategory
                    tmp.Id = IIf(IsDBNull(.Item("IdEvaluationCategory")), 0, .Item("IdEvaluationCategory"))        'IdEvaluationCategory,
                    tmp.Description = IIf(IsDBNull(.Item("Description")), "", .Item("Description"))                 'Description,
                    ' Goes through the TAG setter, so a stored TAG longer than two characters
                    ' throws here. That error is wrapped below, and items added before it stay in
                    ' the list.
                    tmp.TAG = IIf(IsDBNull(.Item("TAG")), "", .Item("TAG"))                                         'TAG,
                    tmp.Language = IIf(IsDBNull(.Item("Language")), 0, .Item("Language"))                           'Language
                    ' Add runs OnValidate and OnInsert, which pass because tmp is exactly a
                    ' clsEvaluationCategory.
                    Me.Add(tmp)
                    tmp = Nothing
                Loop
            End With
            cmd.Dispose()
            connection.Close()
            connection.Dispose()
            connection = Nothing
        Catch ex As Exception
            cmd.Dispose()
            If connection.State = ConnectionState.Open Then
                connection.Close()
            End If
            connection.Dispose()
            connection = Nothing
            ' Wrapped with the collection's type name and ".Load: ", keeping the original as the
            ' inner exception.
            Throw New Exception(Me.GetType.ToString & ".Load: " & ex.Message, ex)
        End Try
    End Sub

#End Region
End Class
