' Maps one row of tblHistoryExam_Question, keyed by idExam and idQuestion, to an object and reads,
' inserts, updates and deletes that row through OLE DB. Each of Load, Save, UpDate and Delete
' opens its own connection from clsGeneral.ConnectionString and fills a SQL template held in a
' field with the current field values. Callers set idExam and idQuestion before Load, UpDate or
' Delete, because those two fields form the WHERE key. On any failure the connection is closed if
' it is open, and the error is rethrown wrapped, with the method name in the message.
Imports System.Data.OleDb
Public Class clsHistoryExam_Question
    '****************************
    '* Atributes
    '****************************
    Private wpidExam As UInteger = 0
    Private wpidQuestion As UInteger = 0
    ''' <summary>
    ''' Holds the linked question object; Load copies only idQuestion into it and does not fetch its
    ''' other data.
    ''' </summary>
    Private wpQuestion As clsHistoryQuestion
    Private wpWeight As Double = 0
    Private wpStudentAnswer As String = ""
    Private wpAnswerScore As Single = 0
    Private wpQuestionOrderNumber As Integer = 0
    ''' <summary>
    ''' Placeholders {0} and {1} take idExam and idQuestion; the values are written straight into
    ''' the SQL text.
    ''' </summary>
    Private wpSqlAccessSelect As String = " SELECT " & _
                                              "[idExam], [idQuestion], [Weight], [StudentsAnswer], [AnswerScore], [QuestionOrderNumber] " & _
                                          "FROM " & _
                                          "  tblHistoryExam_Question " & _
                                          "WHERE " & _
                                          " [idExam] = {0} AND " & _
                                          "   [idQuestion] = {1}"
    ''' <summary>
    ''' Placeholders {0}..{5} follow the column order; Save puts either a literal value, the word
    ''' Null, or a single "?" parameter marker for the answer.
    ''' </summary>
    Private wpSqlAccessInsert As String = " INSERT INTO " & _
                                          "tblHistoryExam_Question " & _
                                          "([idExam], [idQuestion], [Weight], [StudentsAnswer], [AnswerScore], [QuestionOrderNumber] ) " & _
                                          "VALUES                              ( {0}, {1}, {2}, {3}, {4}, {5} )"
    ''' <summary>
    ''' Only Weight, StudentsAnswer and AnswerScore are rewritten, so QuestionOrderNumber and both
    ''' keys remain as stored.
    ''' </summary>
    Private wpSqlAccessUpdate As String = " UPDATE " & _
                                          "tblHistoryExam_Question " & _
                                          "SET " & _
                                          "   [Weight] = {0}, " & _
                                          "[StudentsAnswer] = {1}, " & _
                                          "[AnswerScore] = {2} " & _
                                          "WHERE " & _
                                          " [idExam] = {3} AND " & _
                                          "   [idQuestion] = {4}"
    Private wpSqlAccessDelete As String = " DELETE FROM " & _
                                          "tblHistoryExam_Question " & _
                                          "WHERE       [idExam] = {0} AND         [idQuestion] = {1}"

    '****************************
    '* Constructors
    '****************************
    Public Sub New()
        MyBase.New()
        ' Creating the question here means Question is not Nothing after construction, which Load
        ' relies on when it sets Question.idQuestion.
        Me.wpQuestion = New clsHistoryQuestion()
    End Sub


    '****************************
    '* Properties
    '****************************
    Public Property idExam() As UInteger
        Get
            Return Me.wpidExam
        End Get
        Set(ByVal value As UInteger)
            Me.wpidExam = value
        End Set
    End Property

    Public Property idQuestion() As UInteger
        Get
            Return Me.wpidQuestion
        End Get
        Set(ByVal value As UInteger)
            Me.wpidQuestion = value
        End Set
    End Property

    Public Property Question() As clsHistoryQuestion
        Get
            Return Me.wpQuestion
        End Get
        Set(ByVal value As clsHistoryQuestion)
            Me.wpQuestion = value
        End Set
    End Property

    Public Property Weight() As Double
        Get
            Return Me.wpWeight
        End Get
        Set(ByVal value As Double)
            ' Both ends are inclusive, so 0 and 100 are accepted and 100.5 throws; NaN fails both
            ' comparisons and also throws.
            If value >= 0 And value <= 100 Then
                Me.wpWeight = value
            Else
                Throw New Exception("The property Weight only accepts values between 0 and 100")
            End If
        End Set
    End Property

    Public Property StudentAnswer() As String
        Get
            Return Me.wpStudentAnswer
        End Get
        Set(ByVal value As String)
            ' Leading and trailing spaces are removed, so an answer of only spaces is stored as ""
            ' and Save and UpDate then write Null for it.
            Me.wpStudentAnswer = Trim(value)
        End Set
    End Property

    Public Property AnswerScore() As Single
        Get
            Return Me.wpAnswerScore
        End Get
        Set(ByVal value As Single)
            ' A fraction of full marks: 0.75 is accepted, while 1.5 or -0.1 throws.
            If value >= 0 And value <= 1 Then
                Me.wpAnswerScore = value
            Else
                Throw New Exception("The property AnswerScore only accepts values between 0 and 1")
            End If
        End Set
    End Property

    Public Property QuestionOrderNumber() As Integer
        Get
            Return Me.wpQuestionOrderNumber
        End Get
        Set(ByVal value As Integer)
            Me.wpQuestionOrderNumber = value
        End Set
    End Property
    '****************************
    '* Methods
    '****************************

    Public Sub Load()
        Dim oleDbConn As OleDbConnection = Nothing
        Dim oleDbComm As OleDbCommand = Nothing
        Dim oleDbReader As OleDbDataReader = Nothing

        Try
            oleDbConn = New OleDbConnection(clsGeneral.ConnectionString)
            oleDbConn.Open()

            ' Integer keys only, so the current culture cannot change how they are written in the
            ' SQL.
            oleDbComm = New OleDbCommand(String.Format(Me.wpSqlAccessSelect, Me.wpidExam, Me.wpidQuestion), oleDbConn)
            oleDbReader = oleDbComm.ExecuteReader()
            With oleDbReader
                ' The key filter should give at most one row; if several match, each overwrites
                ' the fields and the last row read wins. If none match, the fields keep their
                ' previous values.
                Do While .Read()
                    If .HasRows Then
                        ' Fields are set directly rather than through the properties, so stored
                        ' values outside the Weight or AnswerScore ranges are loaded without error
                        ' and the answer is not trimmed.
                        Me.wpidExam = IIf(IsDBNull(.Item("idExam")), 0, .Item("idExam"))
                        Me.wpidQuestion = IIf(IsDBNull(.Item("idQuestion")), 0, .Item("idQuestion"))
                        ' The question object receives the same id so that it can be loaded
                        ' separately afterwards.
                        Me.wpQuestion.idQuestion = IIf(IsDBNull(.Item("idQuestion")), 0, .Item("idQuestion"))
                        Me.wpWeight = IIf(IsDBNull(.Item("Weight")), 0.0, .Item("Weight"))
                        Me.wpStudentAnswer = IIf(IsDBNull(.Item("StudentsAnswer")), "", .Item("StudentsAnswer"))
                        Me.wpAnswerScore = IIf(IsDBNull(.Item("AnswerScore")), 0, .Item("AnswerScore"))
                        Me.wpQuestionOrderNumber = IIf(IsDBNull(.Item("QuestionOrderNumber")), 0, .Item("QuestionOrderNumber"))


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
            ' The connection is closed only when it actually opened; if Open itself failed, it is
            ' just released.
            If oleDbConn IsNot Nothing AndAlso oleDbConn.State = ConnectionState.Open Then
                oleDbConn.Close()
                oleDbConn.Dispose()
            End If
            oleDbConn = Nothing
            ' The original exception is kept as InnerException; the message gains the type's full
            ' name and ".Load: " as a prefix.
            Throw New Exception(Me.GetType.ToString & ".Load: " & ex.Message, ex)
        End Try
    End Sub

    Public Sub Save()
        Dim oleDbConn As OleDbConnection = Nothing
        Dim oleDbComm As OleDbCommand = Nothing

        Try
            oleDbConn = New OleDbConnection(clsGeneral.ConnectionString)
            oleDbConn.Open()

            ' InvariantCulture makes a Weight of 12.5 appear as "12.5" and not "12,5", which
            ' Access would read as two values. Any zero value equals Nothing here, so 0 for an id,
            ' Weight, AnswerScore or order number is written as Null, not 0.
            oleDbComm = New OleDbCommand(String.Format(System.Globalization.CultureInfo.InvariantCulture, Me.wpSqlAccessInsert, _
                                                           IIf(Me.wpidExam = Nothing, "Null", Me.wpidExam), _
                                                           IIf(Me.wpidQuestion = Nothing, "Null", Me.wpidQuestion), _
                                                           IIf(Me.wpWeight = Nothing, "Null", Me.wpWeight), _
                                                           IIf(Me.wpStudentAnswer = "", "Null", "?" _
                                                           ), IIf(Me.wpAnswerScore = Nothing, "Null", Me.wpAnswerScore), _
                                                           IIf(Me.wpQuestionOrderNumber = Nothing, "Null", Me.wpQuestionOrderNumber)), oleDbConn)
            ' OLE DB binds parameters by position, not by name, so the one value is added only
            ' when the "?" was placed in the SQL; an empty answer leaves no marker and no
            ' parameter.
            If Me.wpStudentAnswer <> "" Then oleDbComm.Parameters.AddWithValue("@StudentsAnswer", Me.wpStudentAnswer)
            oleDbComm.ExecuteNonQuery()

            oleDbComm.Dispose()
            oleDbComm = Nothing
            oleDbConn.Close()
            oleDbConn.Dispose()
            oleDbConn = Nothing
        Catch ex As Exception
            oleDbComm = Nothing
            If oleDbConn IsNot Nothing AndAlso oleDbConn.State = ConnectionState.Open Then
                oleDbConn.Close()
                oleDbConn.Dispose()
            End If
            oleDbConn = Nothing
            Throw New Exception(Me.GetType.ToString & ".Save: " & ex.Message, ex)
        End Try
    End Sub

    Public Sub UpDate()
        Dim oleDbConn As OleDbConnection = Nothing
        Dim oleDbComm As OleDbCommand = Nothing

        Try
            oleDbConn = New OleDbConnection(clsGeneral.ConnectionString)
            oleDbConn.Open()

            ' The same zero-to-Null rule as in Save applies, so updating with a Weight of 0 stores
            ' Null in that column.
            oleDbComm = New OleDbCommand(String.Format(System.Globalization.CultureInfo.InvariantCulture, Me.wpSqlAccessUpdate, _
                                                           IIf(Me.wpWeight = Nothing, "Null", Me.wpWeight), _
                                                           IIf(Me.wpStudentAnswer = "", "Null", "?" _
                                                           ), IIf(Me.wpAnswerScore = Nothing, "Null", Me.wpAnswerScore), _
                                                         Me.wpidExam, _
                                                         Me.wpidQuestion), oleDbConn)
            ' Adds the answer only when a "?" was generated above, which keeps the marker count
            ' equal to the parameter count.
            If Me.wpStudentAnswer <> "" Then oleDbComm.Parameters.AddWithValue("@StudentsAnswer", Me.wpStudentAnswer)
            oleDbComm.ExecuteNonQuery()
            oleDbComm.Dispose()
            oleDbComm = Nothing
            oleDbConn.Close()
            oleDbConn.Dispose()
            oleDbConn = Nothing
        Catch ex As Exception
            oleDbComm = Nothing
            If oleDbConn IsNot Nothing AndAlso oleDbConn.State = ConnectionState.Open Then
                oleDbConn.Close()
                oleDbConn.Dispose()
            End If
            oleDbConn = Nothing
            Throw New Exception(Me.GetType.ToString & ".UpDate: " & ex.Message, ex)
        End Try
    End Sub

    Public Sub Delete()
        Dim oleDbConn As OleDbConnection = Nothing
        Dim oleDbComm As OleDbCommand = Nothing

        Try
            oleDbConn = New OleDbConnection(clsGeneral.ConnectionString)
            oleDbConn.Open()

            ' If no row matches the key, ExecuteNonQuery affects zero rows and nothing is raised
            ' here.
            oleDbComm = New OleDbCommand(String.Format(Me.wpSqlAccessDelete, Me.wpidExam, Me.wpidQuestion), oleDbConn)
            oleDbComm.ExecuteNonQuery()
            oleDbComm.Dispose()
            oleDbComm = Nothing
            oleDbConn.Close()
            oleDbConn.Dispose()
            oleDbConn = Nothing
        Catch ex As Exception
            oleDbComm = Nothing
            If oleDbConn IsNot Nothing AndAlso oleDbConn.State = ConnectionState.Open Then
                oleDbConn.Close()
                oleDbConn.Dispose()
            End If
            oleDbConn = Nothing
            Throw New Exception(Me.GetType.ToString & ".Delete: " & ex.Message, ex)
        End Try
    End Sub
End Class
