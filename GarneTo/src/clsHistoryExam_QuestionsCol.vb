' Holds a typed list of clsHistoryExam_Question objects and fills it from tblHistoryExam_Question,
' either with every row (Load) or with rows filtered by chosen fields (LoadBy). The CollectionBase
' hooks reject any object whose exact type is not clsHistoryExam_Question. For LoadBy, callers
' first assign filter values through the write-only properties, then pass True for each field that
' should take part in the WHERE clause. Each row becomes a new item built through the item's
' validating properties, so the range checks for Weight and AnswerScore and the trimming of the
' answer apply to data read from the database.
Imports System.Data.OleDb
Public Class clsHistoryExam_QuestionsCol
    Inherits System.Collections.CollectionBase

    Default Public Property Item(ByVal index As Integer) As clsHistoryExam_Question
        Get
            Return CType(Me.List(index), clsHistoryExam_Question)
        End Get
        Set(ByVal value As clsHistoryExam_Question)
            Me.List(index) = value
        End Set
    End Property

    Public Function Add(ByVal value As clsHistoryExam_Question) As Integer
        Return (Me.List.Add(value))
    End Function

    Public Function indexof(ByVal value As clsHistoryExam_Question) As Integer
        Return (Me.List.IndexOf(value))
    End Function

    Public Sub Remove(ByVal value As clsHistoryExam_Question)
        Me.List.Remove(value)
    End Sub

    Public Function Contains(ByVal Value As clsHistoryExam_Question) As Boolean
        Return Me.List.Contains(Value)
    End Function

    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        ' The type must match exactly, so an instance of a subclass is rejected as well.
        If (value.GetType IsNot System.Type.GetType("GarneTo.clsHistoryExam_Question")) Then
            Throw New ArgumentException("Value must be of type clsHistoryExam_Question.", "value")
        End If
    End Sub
    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        If (value.GetType IsNot System.Type.GetType("GarneTo.clsHistoryExam_Question")) Then
            Throw New ArgumentException("Value must be of type clsHistoryExam_Question.", "value")
        End If
    End Sub

    Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        If (newValue.GetType IsNot System.Type.GetType("GarneTo.clsHistoryExam_Question")) Then
            Throw New ArgumentException("newValue must be of type clsHistoryExam_Question.", "newValue")
        End If
    End Sub

    ''' <summary>
    ''' CollectionBase calls this before Add, Remove and Contains-related changes through List, so
    ''' the check guards every entry path as well as the specific hooks.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByVal value As Object)
        If (value.GetType IsNot System.Type.GetType("GarneTo.clsHistoryExam_Question")) Then
            Throw New ArgumentException("value must be of type clsHistoryExam_Question.")
        End If
    End Sub

    ''' <summary>
    ''' Filter values used only by LoadBy; they keep their defaults until set, and Load ignores
    ''' them.
    ''' </summary>
    Private wpidExam As UInteger = 0
    Private wpidQuestion As UInteger = 0
    Private wpWeight As Double = 0
    Private wpStudentAnswer As String = ""
    Private wpAnswerScore As Single = 0
    Private wpQuestionOrderNumber As Short = 0
    ''' <summary>
    ''' Has no WHERE clause; LoadBy appends one, and the trailing space keeps the joined SQL valid.
    ''' </summary>
    Private wpSqlAccessSelectAll As String = " SELECT " & _
                                                 "[idExam],[idQuestion],[Weight],[StudentsAnswer],[AnswerScore],[QuestionOrderNumber]  FROM tblHistoryExam_Question "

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


    Public WriteOnly Property Weight() As Double
        Set(ByVal value As Double)
            If value >= 0 And value <= 100 Then
                Me.wpWeight = value
            Else
                Throw New Exception("The property Weight only accepts values between 0 and 100")
            End If
        End Set
    End Property
    Public WriteOnly Property StudentAnswer() As String
        Set(ByVal value As String)
            Me.wpStudentAnswer = Trim(value)
        End Set
    End Property
    Public WriteOnly Property AnswerScore() As Single
        Set(ByVal value As Single)
            If value >= 0 And value <= 1 Then
                Me.wpAnswerScore = value
            Else
                Throw New Exception("The property AnswerScore only accepts values between 0 and 1")
            End If
        End Set
    End Property
    Public WriteOnly Property QuestionOrderNumber() As Short
        Set(ByVal value As Short)
            Me.wpQuestionOrderNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Rows are appended after any items already in the list, so calling Load twice without Clear
    ''' gives each row twice.
    ''' </summary>
    Public Sub Load()
        Dim oleDbConn As OleDbConnection = Nothing
        Dim oleDbComm As OleDbCommand = Nothing
        Dim oleDbReader As OleDbDataReader = Nothing
        Dim datHistoryExam_Question As clsHistoryExam_Question

        Try
            oleDbConn = New OleDbConnection(clsGeneral.ConnectionString)
            oleDbConn.Open()

            oleDbComm = New OleDbCommand(Me.wpSqlAccessSelectAll, oleDbConn)
            oleDbReader = oleDbComm.ExecuteReader()
            With oleDbReader
                Do While .Read()
                    If .HasRows Then
                        datHistoryExam_Question = New clsHistoryExam_Question()
                        datHistoryExam_Question.idExam = IIf(IsDBNull(.Item("idExam")), 0, .Item("idExam"))
                        datHistoryExam_Question.idQuestion = IIf(IsDBNull(.Item("idQuestion")), 0, .Item("idQuestion"))
                        datHistoryExam_Question.Question.idQuestion = IIf(IsDBNull(.Item("idQuestion")), 0, .Item("idQuestion"))
                        datHistoryExam_Question.Weight = IIf(IsDBNull(.Item("Weight")), 0.0, .Item("Weight"))
                        datHistoryExam_Question.StudentAnswer = IIf(IsDBNull(.Item("StudentsAnswer")), "", .Item("StudentsAnswer"))
                        datHistoryExam_Question.AnswerScore = IIf(IsDBNull(.Item("AnswerScore")), 0, .Item("AnswerScore"))
                        datHistoryExam_Question.QuestionOrderNumber = IIf(IsDBNull(.Item("QuestionOrderNumber")), 0, .Item("QuestionOrderNumber"))
                        ' Add goes through OnValidate, and a range error raised by a property
                        ' above reaches the caller wrapped with ".Load: " in the message.
                        Me.Add(datHistoryExam_Question)
                        datHistoryExam_Question = Nothing
                    End If
                Loop
            End With
            oleDbReader.Close()
            oleDbReader = Nothing
            oleDbComm.Dispose()
            oleDbComm = Nothing
            oleDbConn.Close()
            oleDbConn.Dispose()
            oleDbConn = Nothing
        Catch ex As Exception
            oleDbReader = Nothing
            oleDbComm = Nothing
            If oleDbConn IsNot Nothing AndAlso oleDbConn.State = ConnectionState.Open Then
                oleDbConn.Close()
                oleDbConn.Dispose()
            End If
            oleDbConn = Nothing
            Throw New Exception(Me.GetType.ToString & ".Load: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The Boolean flags choose which stored filter values are used; they are only read, never
    ''' changed. For example, setting idExam to 5 and calling LoadBy(idExam:=True) queries " WHERE 1
    ''' = 1  AND [idExam] = 5".
    ''' </summary>
    Public Sub LoadBy(Optional ByRef idExam As Boolean = False, Optional ByRef idQuestion As Boolean = False, Optional ByRef Weight As Boolean = False, Optional ByRef StudentAnswer As Boolean = False, Optional ByRef AnswerScore As Boolean = False, Optional ByRef QuestionOrderNumber As Boolean = False)
        Dim oleDbConn As OleDbConnection = Nothing
        Dim oleDbComm As OleDbCommand = Nothing
        Dim oleDbReader As OleDbDataReader = Nothing
        Dim datHistoryExam_Question As clsHistoryExam_Question
        ' Starting with a condition that is always true lets each chosen filter be appended as "
        ' AND ..." without tracking whether it is the first one; with no flags set, every row is
        ' returned.
        Dim strWhereClause As String = " WHERE 1 = 1 "

        Try
            oleDbConn = New OleDbConnection(clsGeneral.ConnectionString)
            oleDbConn.Open()
            If idExam Then strWhereClause = strWhereClause & " AND [idExam] = " & wpidExam
            If idQuestion Then strWhereClause = strWhereClause & " AND [idQuestion] = " & wpidQuestion
            ' Invariant formatting keeps the decimal point as "." whatever the user's culture is,
            ' and the same holds for AnswerScore.
            If Weight Then strWhereClause = strWhereClause & " AND [Weight] = " & wpWeight.ToString(System.Globalization.CultureInfo.InvariantCulture)
            ' The answer filter is the only one passed as a parameter; it is a substring match,
            ' not an equality test.
            If StudentAnswer Then strWhereClause = strWhereClause & " AND [StudentsAnswer] LIKE ?"
            If AnswerScore Then strWhereClause = strWhereClause & " AND [AnswerScore] = " & wpAnswerScore.ToString(System.Globalization.CultureInfo.InvariantCulture)
            If QuestionOrderNumber Then strWhereClause = strWhereClause & " AND [QuestionOrderNumber] = " & wpQuestionOrderNumber


            oleDbComm = New OleDbCommand(Me.wpSqlAccessSelectAll & strWhereClause, oleDbConn)
            ' Wraps the value in % wildcards, so a filter of "abc" matches any answer containing
            ' "abc"; an empty filter gives "%%" and matches every non-null answer.
            If StudentAnswer Then oleDbComm.Parameters.AddWithValue("@StudentsAnswer", "%" & wpStudentAnswer & "%")
            oleDbReader = oleDbComm.ExecuteReader()
            With oleDbReader
                Do While .Read()
                    If .HasRows Then
                        datHistoryExam_Question = New clsHistoryExam_Question()
                        ' Rows are mapped exactly as in Load, so a value out of range in the
                        ' database stops the whole call with ".LoadBy: " in the message.
                        datHistoryExam_Question.idExam = IIf(IsDBNull(.Item("idExam")), 0, .Item("idExam"))
                        datHistoryExam_Question.idQuestion = IIf(IsDBNull(.Item("idQuestion")), 0, .Item("idQuestion"))
                        datHistoryExam_Question.Question.idQuestion = IIf(IsDBNull(.Item("idQuestion")), 0, .Item("idQuestion"))
                        datHistoryExam_Question.Weight = IIf(IsDBNull(.Item("Weight")), 0.0, .Item("Weight"))
                        datHistoryExam_Question.StudentAnswer = IIf(IsDBNull(.Item("StudentsAnswer")), "", .Item("StudentsAnswer"))
                        datHistoryExam_Question.AnswerScore = IIf(IsDBNull(.Item("AnswerScore")), 0, .Item("AnswerScore"))
                        datHistoryExam_Question.QuestionOrderNumber = IIf(IsDBNull(.Item("QuestionOrderNumber")), 0, .Item("QuestionOrderNumber"))
                        ' Like Load, existing items are kept and the matching rows are appended
                        ' after them.
                        Me.Add(datHistoryExam_Question)
                        datHistoryExam_Question = Nothing
                    End If
                Loop
            End With
            oleDbReader.Close()
            oleDbReader = Nothing
            oleDbComm.Dispose()
            oleDbComm = Nothing
            oleDbConn.Close()
            oleDbConn.Dispose()
            oleDbConn = Nothing
        Catch ex As Exception
            oleDbReader = Nothing
            oleDbComm = Nothing
            If oleDbConn IsNot Nothing AndAlso oleDbConn.State = ConnectionState.Open Then
                oleDbConn.Close()
                oleDbConn.Dispose()
            End If
            oleDbConn = Nothing
            Throw New Exception(Me.GetType.ToString & ".LoadBy: " & ex.Message, ex)
        End Try
    End Sub

End Class
