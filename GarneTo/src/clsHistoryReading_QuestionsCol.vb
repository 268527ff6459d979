' Holds a list of clsHistoryReading_Question objects and fills it from tblHistoryReading_Question,
' either with every row or with rows filtered on any mix of the three ids. CollectionBase supplies
' the storage and calls the On hooks, which reject items of any other type. The filter values are
' set through write-only properties and are used only by LoadBy, whose Boolean flags choose which
' of them go into the WHERE clause. Both loading methods append to what the list already holds.
Imports System.Data.OleDb

Public Class clsHistoryReading_QuestionsCol
  Inherits CollectionBase

  ''' <summary>
  ''' The cast cannot fail for stored items, because the hooks below admit only
  ''' clsHistoryReading_Question.
  ''' </summary>
  Public Default Property Item(ByVal index As Integer) As clsHistoryReading_Question
    Get
      Return DirectCast(MyBase.List.Item(index), clsHistoryReading_Question)
    End Get
    Set(ByVal value As clsHistoryReading_Question)
      MyBase.List.Item(index) = value
    End Set
  End Property

  Public Function Add(ByVal value As clsHistoryReading_Question) As Integer
    Return MyBase.List.Add(value)
  End Function

  Public Function indexof(ByVal value As clsHistoryReading_Question) As Integer
    Return MyBase.List.IndexOf(value)
  End Function

  Public Sub Remove(ByVal value As clsHistoryReading_Question)
    MyBase.List.Remove(value)
  End Sub

  Public Function Contains(ByVal Value As clsHistoryReading_Question) As Boolean
    Return MyBase.List.Contains(Value)
  End Function

  ''' <summary>
  ''' Compares runtime type identity with the type named by the string, so even a subclass of
  ''' clsHistoryReading_Question is refused.
  ''' </summary>
  Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
    If value.GetType IsNot System.Type.GetType("GarneTo.clsHistoryReading_Question") Then
      Throw New System.ArgumentException("Value must be of type clsHistoryReading_Question.", "value")
    End If
  End Sub

  Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
    If value.GetType IsNot System.Type.GetType("GarneTo.clsHistoryReading_Question") Then
      Throw New System.ArgumentException("Value must be of type clsHistoryReading_Question.", "value")
    End If
  End Sub

  Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
    If newValue.GetType IsNot System.Type.GetType("GarneTo.clsHistoryReading_Question") Then
      Throw New System.ArgumentException("newValue must be of type clsHistoryReading_Question.", "newValue")
    End If
  End Sub

  ''' <summary>
  ''' CollectionBase runs OnValidate before each insert, set and remove, so every one of those
  ''' operations checks the type here as well as in the matching hook above.
  ''' </summary>
  Protected Overrides Sub OnValidate(ByVal value As Object)
    If Not value.GetType Is System.Type.GetType("GarneTo.clsHistoryReading_Question") Then
      Throw New System.ArgumentException("value must be of type clsHistoryReading_Question.")
    End If
  End Sub

  ''' <summary>
  ''' Filter values used only by LoadBy; Load ignores them. They start at zero and cannot be read
  ''' back.
  ''' </summary>
  Private wpidExam As UInteger
  Private wpidQuestion As UInteger
  Private wpidReading As UInteger

  ''' <summary>
  ''' Has no WHERE clause; LoadBy appends its own to this text.
  ''' </summary>
  Private wpSqlAccessSelectAll As String = " SELECT " & _
                                      "[idExam] " & _
                                      " ,[idReading] " & _
                                      " ,[idQuestion] " & _
                                      " FROM tblHistoryReading_Question "

  Public Sub New()
    wpidExam = 0
    wpidQuestion = 0
    wpidReading = 0
  End Sub

  Public WriteOnly Property idExam() As UInteger
    Set(ByVal value As UInteger)
      wpidExam = value
    End Set
  End Property

  Public WriteOnly Property idQuestion() As UInteger
    Set(ByVal value As UInteger)
      wpidQuestion = value
    End Set
  End Property

  Public WriteOnly Property idReading() As UInteger
    Set(ByVal value As UInteger)
      wpidReading = value
    End Set
  End Property

  ''' <summary>
  ''' Adds one item per table row without clearing the list first, so calling it twice duplicates
  ''' every entry.
  ''' </summary>
  Public Sub Load()
    Dim cnnDB As OleDbConnection = Nothing
    Dim cmdDB As OleDbCommand = Nothing
    Dim drdDB As OleDbDataReader = Nothing
    Dim objReading_Question As clsHistoryReading_Question
    Try
      cnnDB = New OleDbConnection(clsGeneral.ConnectionString)
      cnnDB.Open()
      cmdDB = New OleDbCommand(wpSqlAccessSelectAll, cnnDB)
      drdDB = cmdDB.ExecuteReader
      While drdDB.Read
        If drdDB.HasRows Then
          ' Items are filled through their properties, so their key fields stay at zero. Call Load
          ' on an item before UpDate if UpDate must find this row.
          objReading_Question = New clsHistoryReading_Question
          objReading_Question.idExam = CUInt(IIf(IsDBNull(drdDB("idExam")), 0, drdDB("idExam")))
          objReading_Question.idReading = CUInt(IIf(IsDBNull(drdDB("idReading")), 0, drdDB("idReading")))
          objReading_Question.idQuestion = CUInt(IIf(IsDBNull(drdDB("idQuestion")), 0, drdDB("idQuestion")))
          Add(objReading_Question)
          objReading_Question = Nothing
        End If
      End While
      drdDB.Close()
      drdDB = Nothing
      cmdDB.Dispose()
      cmdDB = Nothing
      cnnDB.Close()
      cnnDB.Dispose()
      cnnDB = Nothing
    Catch ex As Exception
      drdDB = Nothing
      cmdDB = Nothing
      If cnnDB IsNot Nothing AndAlso cnnDB.State = ConnectionState.Open Then
        cnnDB.Dispose()
        cnnDB.Close()
      End If
      cnnDB = Nothing
      Throw New Exception(Me.GetType.ToString & ".Load: " & ex.Message, ex)
    End Try
  End Sub

  ''' <summary>
  ''' Each flag that is True adds a condition on the matching filter field. The flags are passed
  ''' ByRef but are never written.
  ''' </summary>
  Public Sub LoadBy(Optional ByRef idExam As Boolean = False, Optional ByRef idQuestion As Boolean = False, Optional ByRef idReading As Boolean = False)
    Dim cnnDB As OleDbConnection = Nothing
    Dim cmdDB As OleDbCommand = Nothing
    Dim drdDB As OleDbDataReader = Nothing
    Dim objReading_Question As clsHistoryReading_Question
    ' WHERE 1 = 1 lets every condition begin with AND, whichever flags are set; with all flags
    ' False the query returns every row, as Load does. Example: idExam and idReading True with
    ' filters 5 and 2 give WHERE 1 = 1 AND [idExam] = 5 AND [idReading] = 2.
    Dim strWhere As String = " WHERE 1 = 1 "
    Try
      If idExam Then
        ' The UInteger concatenates as plain digits, so no quoting is involved.
        strWhere += " AND [idExam] = " & wpidExam
      End If
      If idQuestion Then
        strWhere += " AND [idQuestion] = " & wpidQuestion
      End If
      If idReading Then
        strWhere += " AND [idReading] =  " & wpidReading
      End If

      cnnDB = New OleDbConnection(clsGeneral.ConnectionString)
      cnnDB.Open()
      ' The filter clause is appended to the unfiltered select, so the column list stays the same
      ' as in Load.
      cmdDB = New OleDbCommand(wpSqlAccessSelectAll & strWhere, cnnDB)
      drdDB = cmdDB.ExecuteReader
      While drdDB.Read
        If drdDB.HasRows Then
          objReading_Question = New clsHistoryReading_Question
          objReading_Question.idExam = CUInt(IIf(IsDBNull(drdDB("idExam")), 0, drdDB("idExam")))
          objReading_Question.idReading = CUInt(IIf(IsDBNull(drdDB("idReading")), 0, drdDB("idReading")))
          objReading_Question.idQuestion = CUInt(IIf(IsDBNull(drdDB("idQuestion")), 0, drdDB("idQuestion")))
          ' The rows come in the order the database returns them, since the query has no ORDER BY.
          Add(objReading_Question)
          objReading_Question = Nothing
        End If
      End While
      drdDB.Close()
      drdDB = Nothing
      cmdDB.Dispose()
      cmdDB = Nothing
      cnnDB.Close()
      cnnDB.Dispose()
      cnnDB = Nothing
    Catch ex As Exception
      drdDB = Nothing
      cmdDB = Nothing
      If cnnDB IsNot Nothing AndAlso cnnDB.State = ConnectionState.Open Then
        cnnDB.Dispose()
        cnnDB.Close()
      End If
      cnnDB = Nothing
      Throw New Exception(Me.GetType.ToString & ".LoadBy: " & ex.Message, ex)
    End Try
  End Sub

End Class
