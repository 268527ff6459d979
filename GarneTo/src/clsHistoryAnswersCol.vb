' Reads answer-history rows from the tblHistoryAnswer table over OleDb and keeps them as a typed
' list of clsHistoryAnswer objects. Load fetches every row, while LoadBy fetches only rows
' matching chosen fields. The write-only properties hold the filter values that LoadBy reads, so
' callers must set them before calling it with the matching flags set to True. Both loaders append
' to whatever the list already holds. Any failure is rethrown with the class name and the method
' name prefixed to the message.
Imports System.Data.OleDb

Public Class clsHistoryAnswersCol
    Inherits CollectionBase

    Private wpidExam As UInteger
    Private wpidQuestion As UInteger
    Private wpAnswerText As String
    Private wpCorrectAnswer As Boolean
    Private wpIncludesVideo As Boolean
    Private wpIncludesAudio As Boolean
    Private wpIncludesImage As Boolean
    Private wpAnswerImage As String
    Private wpAnswerVideo As String
    Private wpAnswerAudio As String
    Private wpPairUnion As Short
    Private wpSequence As Short

    ''' <summary>
    ''' Base query with no WHERE clause, so LoadBy can append its filter text directly; the column
    ''' names listed here are the same ones the load loops read by name.
    ''' </summary>
    Private wpSqlAccessSelectAll As String = " SELECT [idExam],[idAnswer],[idQuestion],[AnswerText],[CorrectAnswer],[IncludesVideo],[IncludesAudio],[IncludesImage],[AnswerImage],[AnswerVideo],[AnswerAudio],[PairUnion],[Sequence] FROM tblHistoryAnswer"

    ''' <summary>
    ''' Casts the stored object back to clsHistoryAnswer; an index outside 0 to Count - 1 throws
    ''' from the underlying list.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As clsHistoryAnswer
        Get
            Return CType(List(index), clsHistoryAnswer)
        End Get
        Set(ByVal Value As clsHistoryAnswer)
            List(index) = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the zero-based position of the new item; the value passes through OnValidate and
    ''' OnInsert first, so a wrong type is rejected before it is stored.
    ''' </summary>
    Public Function Add(ByVal value As clsHistoryAnswer) As Integer
        Return (List.Add(value))
    End Function

    Public Function indexof(ByVal value As clsHistoryAnswer) As Integer
        Return (List.IndexOf(value))
    End Function

    Public Sub Remove(ByVal value As clsHistoryAnswer)
        List.Remove(value)
    End Sub

    Public Function Contains(ByVal Value As clsHistoryAnswer) As Boolean
        Return (List.Contains(Value))
    End Function


    ''' <summary>
    ''' Compares the exact runtime type with the type looked up by its full name, so a subclass of
    ''' clsHistoryAnswer is rejected as well.
    ''' </summary>
    Protected Overrides Sub OnInsert(ByVal index As Integer, _
                                     ByVal value As [Object])
        If value.GetType() IsNot Type.GetType("GarneTo.clsHistoryAnswer") Then
            Throw New ArgumentException("Value must be of type clsHistoryAnswer.", "value")
        End If
    End Sub

    Protected Overrides Sub OnRemove(ByVal index As Integer, _
                                     ByVal value As [Object])
        ' Removal applies the same exact-type check, so Remove throws for a wrong type instead of
        ' silently finding nothing.
        If value.GetType() IsNot Type.GetType("GarneTo.clsHistoryAnswer") Then
            Throw New ArgumentException("Value must be of type clsHistoryAnswer.", "value")
        End If
    End Sub

    Protected Overrides Sub OnSet(ByVal index As Integer, _
                                  ByVal oldValue As [Object], _
                                  ByVal newValue As [Object])
        ' Only the incoming value is checked; the old value being replaced is not inspected.
        If newValue.GetType() IsNot Type.GetType("GarneTo.clsHistoryAnswer") Then
            Throw New ArgumentException("newValue must be of type clsHistoryAnswer.", "newValue")
        End If
    End Sub

    ''' <summary>
    ''' CollectionBase calls this before OnInsert, OnRemove and OnSet, so every add, remove and set
    ''' is type-checked twice.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByVal value As [Object])
        If value.GetType() IsNot Type.GetType("GarneTo.clsHistoryAnswer") Then
            Throw New ArgumentException("value must be of type clsHistoryAnswer.")
        End If
    End Sub
    'Nueva metodologia
    Sub New()
        ' Assigning Nothing to value-type fields stores their defaults (0 or False), so no filter
        ' value is ever unset; string fields start as empty strings.
        Me.wpidExam = Nothing
        Me.wpidQuestion = Nothing
        Me.wpAnswerText = ""
        Me.wpCorrectAnswer = Nothing
        Me.wpIncludesVideo = Nothing
        Me.wpIncludesAudio = Nothing
        Me.wpIncludesImage = Nothing
        Me.wpAnswerImage = ""
        Me.wpAnswerVideo = ""
        Me.wpAnswerAudio = ""
        Me.wpPairUnion = Nothing
        Me.wpSequence = Nothing
    End Sub
    ''' <summary>
    ''' These write-only properties only feed LoadBy; a value set here has effect only if the
    ''' matching flag is passed as True.
    ''' </summary>
    Public WriteOnly Property idExam() As UInteger
        Set(ByVal value As UInteger)
            Me.wpidExam = value
        End Set
    End Property
    Public WriteOnly Property idQuestion() As UInteger
        Set(ByVal value As UInteger)
            Me.wpidQuestion = value
        End Set
    End Property
    Public WriteOnly Property AnswerText() As String
        Set(ByVal value As String)
            ' Trim drops leading and trailing spaces, so the LIKE search in LoadBy uses the
            ' trimmed text.
            Me.wpAnswerText = Trim(value)
        End Set
    End Property
    Public WriteOnly Property CorrectAnswer() As Boolean
        Set(ByVal value As Boolean)
            Me.wpCorrectAnswer = value
        End Set
    End Property
    Public WriteOnly Property IncludesVideo() As Boolean
        Set(ByVal value As Boolean)
            Me.wpIncludesVideo = value
        End Set
    End Property
    Public WriteOnly Property IncludesAudio() As Boolean
        Set(ByVal value As Boolean)
            Me.wpIncludesAudio = value
        End Set
    End Property
    Public WriteOnly Property IncludesImage() As Boolean
        Set(ByVal value As Boolean)
            Me.wpIncludesImage = value
        End Set
    End Property
    Public WriteOnly Property AnswerImage() As String
        Set(ByVal value As String)
            ' Stored trimmed, so the exact-match filter on AnswerImage compares against the
            ' trimmed path text.
            Me.wpAnswerImage = Trim(value)
        End Set
    End Property
    Public WriteOnly Property AnswerVideo() As String
        Set(ByVal value As String)
            Me.wpAnswerVideo = Trim(value)
        End Set
    End Property
    Public WriteOnly Property AnswerAudio() As String
        Set(ByVal value As String)
            Me.wpAnswerAudio = Trim(value)
        End Set
    End Property
    Public WriteOnly Property PairUnion() As Short
        Set(ByVal value As Short)
            Me.wpPairUnion = value
        End Set
    End Property
    Public WriteOnly Property Sequence() As Short
        Set(ByVal value As Short)
            Me.wpSequence = value
        End Set
    End Property
    ''' <summary>
    ''' Adds one clsHistoryAnswer per table row without clearing the list first; calling it twice
    ''' leaves every row in the list twice.
    ''' </summary>
    Public Sub Load()
        Dim cmdGeneral As System.Data.OleDb.OleDbCommand = Nothing
        Dim cnnGeneral As System.Data.OleDb.OleDbConnection = Nothing
        Dim rdrGeneral As System.Data.OleDb.OleDbDataReader = Nothing
        Dim ClassTmp As clsHistoryAnswer
        Try
            cnnGeneral = New System.Data.OleDb.OleDbConnection(clsGeneral.ConnectionString)
            cnnGeneral.Open()
            cmdGeneral = New System.Data.OleDb.OleDbCommand(Me.wpSqlAccessSelectAll, cnnGeneral)
            rdrGeneral = cmdGeneral.ExecuteReader()
            With rdrGeneral
                Do While .Read()
                    ' Read already returned True here, so HasRows is always True inside the loop.
                    If .HasRows Then
                        ClassTmp = New clsHistoryAnswer()
                        ' IIf evaluates both branches, then picks 0, an empty string or False in
                        ' place of a database null so a null column never reaches the item's
                        ' property.
                        ClassTmp.idExam = IIf(IsDBNull(rdrGeneral.Item("idExam")), 0, rdrGeneral.Item("idExam"))
                        ClassTmp.idAnswer = IIf(IsDBNull(rdrGeneral.Item("idAnswer")), 0, rdrGeneral.Item("idAnswer"))
                        ClassTmp.idQuestion = IIf(IsDBNull(rdrGeneral.Item("idQuestion")), 0, rdrGeneral.Item("idQuestion"))
                        ClassTmp.AnswerText = IIf(IsDBNull(rdrGeneral.Item("AnswerText")), "", rdrGeneral.Item("AnswerText"))
                        ClassTmp.CorrectAnswer = IIf(IsDBNull(rdrGeneral.Item("CorrectAnswer")), False, rdrGeneral.Item("CorrectAnswer"))
                        ClassTmp.IncludesVideo = IIf(IsDBNull(rdrGeneral.Item("IncludesVideo")), False, rdrGeneral.Item("IncludesVideo"))
                        ClassTmp.IncludesAudio = IIf(IsDBNull(rdrGeneral.Item("IncludesAudio")), False, rdrGeneral.Item("IncludesAudio"))
                        ClassTmp.IncludesImage = IIf(IsDBNull(rdrGeneral.Item("IncludesImage")), False, rdrGeneral.Item("IncludesImage"))
                        ClassTmp.AnswerImage = IIf(IsDBNull(rdrGeneral.Item("AnswerImage")), "", rdrGeneral.Item("AnswerImage"))
                        ClassTmp.AnswerVideo = IIf(IsDBNull(rdrGeneral.Item("AnswerVideo")), "", rdrGeneral.Item("AnswerVideo"))
                        ClassTmp.AnswerAudio = IIf(IsDBNull(rdrGeneral.Item("AnswerAudio")), "", rdrGeneral.Item("AnswerAudio"))
                        ClassTmp.PairUnion = IIf(IsDBNull(rdrGeneral.Item("PairUnion")), 0, rdrGeneral.Item("PairUnion"))
                        ClassTmp.Sequence = IIf(IsDBNull(rdrGeneral.Item("Sequence")), 0, rdrGeneral.Item("Sequence"))
                        ' Goes through the collection's own Add, so each loaded row passes the
                        ' same type checks as caller-added items.
                        Me.Add(ClassTmp)
                        ClassTmp = Nothing
                    End If
                Loop
            End With
            ' Closing the reader first frees the connection so it can be closed and disposed
            ' afterwards.
            rdrGeneral.Close()
            rdrGeneral = Nothing
            cmdGeneral.Dispose()
            cmdGeneral = Nothing
            cnnGeneral.Close()
            cnnGeneral.Dispose()
            cnnGeneral = Nothing
        Catch ex As Exception
            ' The reader and command are only dropped here; the connection is closed only when it
            ' was opened, since the failure may have happened before or during Open.
            rdrGeneral = Nothing
            cmdGeneral = Nothing
            If cnnGeneral IsNot Nothing AndAlso cnnGeneral.State = ConnectionState.Open Then
                cnnGeneral.Close()
                cnnGeneral.Dispose()
            End If
            cnnGeneral = Nothing
            ' Wraps the error with the full type name and ".Load:" in front of the original
            ' message, and keeps the original as the inner exception.
            Throw New Exception(Me.GetType.ToString & ".Load: " & ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Each flag left False adds no condition, so LoadBy() with no arguments returns the same rows
    ''' as Load; every flag set to True narrows the result with an AND on that field's stored value.
    ''' </summary>
    Public Sub LoadBy(Optional ByRef idExam As Boolean = Nothing, _
                       Optional ByRef idQuestion As Boolean = Nothing, _
                       Optional ByRef AnswerText As Boolean = Nothing, _
                       Optional ByRef CorrectAnswer As Boolean = Nothing, _
                       Optional ByRef IncludesVideo As Boolean = Nothing, _
                       Optional ByRef IncludesAudio As Boolean = Nothing, _
                       Optional ByRef IncludesImage As Boolean = Nothing, _
                       Optional ByRef AnswerImage As Boolean = Nothing, _
                       Optional ByRef AnswerVideo As Boolean = Nothing, _
                       Optional ByRef AnswerAudio As Boolean = Nothing, _
                       Optional ByRef PairUnion As Boolean = Nothing, _
                       Optional ByRef Sequence As Boolean = Nothing)
        Dim cmdGeneral As System.Data.OleDb.OleDbCommand = Nothing
        Dim cnnGeneral As System.Data.OleDb.OleDbConnection = Nothing
        Dim rdrGeneral As System.Data.OleDb.OleDbDataReader = Nothing
        Dim ClassTmp As clsHistoryAnswer
        ' The constant true condition lets every filter below start with AND no matter which flags
        ' are set.
        Dim SqlFilters As String = " WHERE 1 = 1 "
        Try
            cnnGeneral = New System.Data.OleDb.OleDbConnection(clsGeneral.ConnectionString)
            cnnGeneral.Open()
            ' Example: after idExam = 5 and LoadBy(idExam:=True), the filter becomes " WHERE 1 = 1
            ' AND [idExam] = 5".
            If idExam Then SqlFilters &= " AND [idExam] = " & Me.wpidExam
            If idQuestion Then SqlFilters &= " AND [idQuestion] = " & Me.wpidQuestion
            ' Substring match: the text is wrapped in % on both sides, and each single quote is
            ' doubled so it stays inside the SQL string literal.
            If AnswerText Then SqlFilters &= " AND [AnswerText] LIKE '%" & Me.wpAnswerText.Replace("'", "''") & "%'"
            ' The stored Boolean is written as the literal TRUE or FALSE, so passing
            ' CorrectAnswer:=True with the field still False matches the wrong answers.
            If CorrectAnswer Then SqlFilters &= " AND [CorrectAnswer] = " & IIf(Me.wpCorrectAnswer = True, "TRUE", "FALSE")
            If IncludesVideo Then SqlFilters &= " AND [IncludesVideo] = " & IIf(Me.wpIncludesVideo = True, "TRUE", "FALSE")
            If IncludesAudio Then SqlFilters &= " AND [IncludesAudio] = " & IIf(Me.wpIncludesAudio = True, "TRUE", "FALSE")
            If IncludesImage Then SqlFilters &= " AND [IncludesImage] = " & IIf(Me.wpIncludesImage = True, "TRUE", "FALSE")
            ' Unlike AnswerText, the media paths must match exactly, again with single quotes
            ' doubled.
            If AnswerImage Then SqlFilters &= " AND [AnswerImage] = '" & Me.wpAnswerImage.Replace("'", "''") & "'"
            If AnswerVideo Then SqlFilters &= " AND [AnswerVideo] = '" & Me.wpAnswerVideo.Replace("'", "''") & "'"
            If AnswerAudio Then SqlFilters &= " AND [AnswerAudio] = '" & Me.wpAnswerAudio.Replace("'", "''") & "'"
            ' Short values are concatenated as plain numbers, so a default of 0 filters for rows
            ' whose value is 0.
            If PairUnion Then SqlFilters &= " AND [PairUnion] = " & Me.wpPairUnion
            If Sequence Then SqlFilters &= " AND [Sequence] = " & Me.wpSequence
            ' The final command is the base SELECT followed by all collected filters, and it is
            ' built only after the connection has opened.
            cmdGeneral = New System.Data.OleDb.OleDbCommand(Me.wpSqlAccessSelectAll & SqlFilters, cnnGeneral)
            rdrGeneral = cmdGeneral.ExecuteReader()
            With rdrGeneral
                Do While .Read()
                    If .HasRows Then
                        ClassTmp = New clsHistoryAnswer()
                        ClassTmp.idExam = IIf(IsDBNull(rdrGeneral.Item("idExam")), 0, rdrGeneral.Item("idExam"))
                        ClassTmp.idAnswer = IIf(IsDBNull(rdrGeneral.Item("idAnswer")), 0, rdrGeneral.Item("idAnswer"))
                        ClassTmp.idQuestion = IIf(IsDBNull(rdrGeneral.Item("idQuestion")), 0, rdrGeneral.Item("idQuestion"))
                        ClassTmp.AnswerText = IIf(IsDBNull(rdrGeneral.Item("AnswerText")), "", rdrGeneral.Item("AnswerText"))
                        ClassTmp.CorrectAnswer = IIf(IsDBNull(rdrGeneral.Item("CorrectAnswer")), False, rdrGeneral.Item("CorrectAnswer"))
                        ClassTmp.IncludesVideo = IIf(IsDBNull(rdrGeneral.Item("IncludesVideo")), False, rdrGeneral.Item("IncludesVideo"))
                        ClassTmp.IncludesAudio = IIf(IsDBNull(rdrGeneral.Item("IncludesAudio")), False, rdrGeneral.Item("IncludesAudio"))
                        ClassTmp.IncludesImage = IIf(IsDBNull(rdrGeneral.Item("IncludesImage")), False, rdrGeneral.Item("IncludesImage"))
                        ClassTmp.AnswerImage = IIf(IsDBNull(rdrGeneral.Item("AnswerImage")), "", rdrGeneral.Item("AnswerImage"))
                        ClassTmp.AnswerVideo = IIf(IsDBNull(rdrGeneral.Item("AnswerVideo")), "", rdrGeneral.Item("AnswerVideo"))
                        ClassTmp.AnswerAudio = IIf(IsDBNull(rdrGeneral.Item("AnswerAudio")), "", rdrGeneral.Item("AnswerAudio"))
                        ClassTmp.PairUnion = IIf(IsDBNull(rdrGeneral.Item("PairUnion")), 0, rdrGeneral.Item("PairUnion"))
                        ClassTmp.Sequence = IIf(IsDBNull(rdrGeneral.Item("Sequence")), 0, rdrGeneral.Item("Sequence"))
                        Me.Add(ClassTmp)
                        ClassTmp = Nothing
                    End If
                Loop
            End With
            rdrGeneral.Close()
            rdrGeneral = Nothing
            cmdGeneral.Dispose()
            cmdGeneral = Nothing
            cnnGeneral.Close()
            cnnGeneral.Dispose()
            cnnGeneral = Nothing
        Catch ex As Exception
            rdrGeneral = Nothing
            cmdGeneral = Nothing
            If cnnGeneral IsNot Nothing AndAlso cnnGeneral.State = ConnectionState.Open Then
                cnnGeneral.Close()
                cnnGeneral.Dispose()
            End If
            cnnGeneral = Nothing
            ' Same wrapping as Load, with ".LoadBy:" in front of the original message so the
            ' failing method can be told apart.
            Throw New Exception(Me.GetType.ToString & ".LoadBy: " & ex.Message, ex)
        End Try
    End Sub
    'Fin Nueva metodologia
End Class
