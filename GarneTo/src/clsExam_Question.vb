' Represents one exam–question row, holding its exam, question and answer objects plus weight, the
' student's answer as XML text, score and order number. The constructor creates the three child
' objects so callers can set Exam.Id and Question.Id right away. Those two ids form the key for
' both database calls: Load builds a SELECT from them and copies the returned columns into the
' fields, and Update writes weight, student's answer and score back to the same row. Dispose calls
' Dispose on the children and zeroes the scalar fields.
Imports System.Xml
Imports System.Data.OleDb

''' <summary>
''' Esta clase representa la tabla EXAM_QUESTION en el modelo de datos.  La implementación d este DAC hace distincion entre contextos.
''' </summary>
''' <remarks></remarks>
Public Class clsExam_Question

#Region "Propiedades de Clase."
    ''' <summary>
    ''' Created in the constructor, so Exam.Id can be set before Load or Update without a null
    ''' check.
    ''' </summary>
    Private wpExam As clsExam
    Private wpQuestion As clsQuestion
    Private wpAnswer As clsAnswer
    ''' <summary>
    ''' Update writes 0 as SQL Null, and Load turns a null column back into 0, so 0 means "no
    ''' weight".
    ''' </summary>
    Private wpWeight As Double
    Private wpStudentsAnswer As String
    ''' <summary>
    ''' As with Weight, a score of 0 is stored as Null by Update.
    ''' </summary>
    Private wpAnswerScore As Single
    Private wpQuestionOrderNumber As Integer

    Public Property Exam() As clsExam
        Get
            Return wpExam

        End Get
        Set(ByVal Value As clsExam)
            wpExam = Value
        End Set
    End Property

    Public Property Question() As clsQuestion
        Get
            Return wpQuestion

        End Get
        Set(ByVal Value As clsQuestion)
            wpQuestion = Value
        End Set
    End Property

    Public Property Answer() As clsAnswer
        Get
            Return wpAnswer
        End Get
        Set(ByVal Value As clsAnswer)
            wpAnswer = Value
        End Set
    End Property

    Public Property Weight() As Double
        Get
            Return wpWeight

        End Get
        Set(ByVal Value As Double)
            wpWeight = Value
        End Set
    End Property

    Public Property StudentsAnswer() As String
        Get
            Return wpStudentsAnswer
        End Get

        Set(ByVal Value As String)
            ' The text is parsed with XmlDocument only to check it is well formed, and is stored
            ' only if parsing succeeds. A blank or whitespace-only value is ignored and the
            ' previous answer is kept, so this setter cannot clear the field.
            Try

                If (Trim(Value) <> "") Then
                    Dim xmlStudentsAnswer As New Xml.XmlDocument
                    xmlStudentsAnswer.LoadXml(Value)
                    wpStudentsAnswer = Value
                End If
            Catch ex As Exception
                ' Any parse failure surfaces as this generic exception, and the parser's own
                ' message is not included.
                Throw New Exception("Error, the String doesn't have a correct Format for a XML standard, please check your string")
            End Try

        End Set
    End Property

    Public Property AnswerScore() As Single
        Get
            Return wpAnswerScore

        End Get
        Set(ByVal Value As Single)
            wpAnswerScore = Value
        End Set
    End Property

    Public Property QuestionOrderNumber() As Integer
        Get
            Return wpQuestionOrderNumber

        End Get
        Set(ByVal Value As Integer)
            wpQuestionOrderNumber = Value
        End Set
    End Property

#End Region

#Region "Variables de conexion"
    '__________________________________________________________________________________________
    '     Variables de conexion.
    '__________________________________________________________________________________________
    Private wpSelectQry As String = " " & _
    "SELECT     EQ.[idExam], EQ.[idQuestion], A.[idAnswer], [Weight], [StudentsAnswer], [AnswerScore], [QuestionOrderNumber], RQ.[idReading] " & _
    "FROM       (tblExam_Question EQ " & _
    "  LEFT JOIN tblAnswer A " & _
    " ON         A.[idQuestion] = EQ.[idQuestion]) " & _
    " LEFT JOIN  tblReading_Question RQ " & _
    " ON         RQ.[idQuestion] = EQ.[idQuestion] " & _
    " WHERE      (EQ.[idExam]= {0}) AND (EQ.[idQuestion] = {1}) "


    ''' <summary>
    ''' The {n} slots are filled with String.Format, while the single "?" is a positional OleDb
    ''' parameter. This lets the XML answer text go in without any quoting.
    ''' </summary>
    Private wpUpdateQry As String = " " & _
    "UPDATE    tblExam_Question  " & _
    "SET       [Weight] = {0}  " & _
    ",         [StudentsAnswer] = ?  " & _
    ",         [AnswerScore] = {1}  " & _
    "WHERE     [idExam] = {2}  " & _
    "AND       [idQuestion] = {3} "

#End Region

#Region "Constructores/Destructores."
    '__________________________________________________________________________________________
    '     Constructores/Destructores.
    '__________________________________________________________________________________________
    Public Sub New()
        ' The children must exist before Load and Update run, because both read wpExam.Id and
        ' wpQuestion.Id.
        wpExam = New clsExam
        wpQuestion = New clsQuestion
        wpAnswer = New clsAnswer
        wpWeight = 0
        wpStudentsAnswer = ""
        wpAnswerScore = 0
        wpQuestionOrderNumber = 0
    End Sub


    ''' <summary>
    ''' Load's error path calls this method, so a failed Load leaves the object reset and its
    ''' children disposed.
    ''' </summary>
    Public Sub Dispose()
        wpExam.Dispose()
        wpQuestion.Dispose()
        wpAnswer.Dispose()
        wpWeight = 0
        wpStudentsAnswer = ""
        wpAnswerScore = 0
        wpQuestionOrderNumber = 0
    End Sub
#End Region

#Region "Metodos."
    Public Sub Load()
        '====================================================
        ' Procedure	:	Load
        ' Purpose	:	Cargar los datos de exampregunta basado en idexamen, idpregunta
        '
        ' Inputs	:   wpusuario.norden,wpUsuario.semestre,wpusuario.grupo
        ' Globals   :	Ninguna
        ' Returns	:
        ' Date/Time	:	Oct 20, 2011
        ' History	:	Oct 20, 2011	-	Creacion del procedimiento
        '===============================================================================
        ' Parameters:
        '===============================================================================

        ' Conjunto de datos
        Dim objReader As OleDbDataReader
        Dim objException As Exception

        ' Comandos.
        Dim objDBCommand As OleDbCommand
        Dim objDBConnection As OleDbConnection

        ' Exam 12 and question 5 give "(EQ.[idExam]= 12) AND (EQ.[idQuestion] = 5)".
        Dim strSelect As String = String.Format(wpSelectQry, wpExam.Id.ToString, wpQuestion.Id.ToString)

        ' Establece la conexión y comandos.
        objDBConnection = New OleDbConnection(ConnectionString)
        objDBCommand = New OleDbCommand(strSelect, objDBConnection)

        ' Intenta abrir una conexión hacia la base de datos.
        Try
            objDBConnection.Open()

            ' Define las propieades al objeto Command.
            objDBCommand.CommandType = CommandType.Text

            ' Crea el objeto dataset.   
            objReader = objDBCommand.ExecuteReader()

            ' Procesa las filas devueltas en el conjunto de datos.
            ' ----------------------------------------------------------------------------------
            ' Recorre cada una de las filas en el dataset (solo debe pasar por aqui una vez).
            With objReader
                ' The LEFT JOIN to tblAnswer gives one row per answer of the question, and each
                ' pass overwrites the fields, so the last row wins. For example, a question with
                ' three answers gives three rows, and wpAnswer.Id ends as the third row's
                ' idAnswer. With no rows, every field keeps its prior value.
                While .Read

                    ' De la tabla exams.
                    wpExam.Id = IIf(IsDBNull(.Item("idExam")) = True, 0, .Item("idExam"))
                    wpQuestion.Id = IIf(IsDBNull(.Item("idQuestion")) = True, 0, .Item("idQuestion"))

                    ' De la tabla question.
                    wpAnswer.Id = IIf(IsDBNull(.Item("idAnswer")) = True, 0, .Item("idAnswer"))
                    ' IIf evaluates both branches and returns Object, which is converted
                    ' implicitly on assignment. A DBNull column becomes 0.
                    wpWeight = IIf(IsDBNull(.Item("Weight")) = True, 0, .Item("Weight"))
                    ' The field is set directly, not through the StudentsAnswer property, so text
                    ' read from the database is not checked as XML.
                    wpStudentsAnswer = IIf(IsDBNull(.Item("StudentsAnswer")) = True, "", .Item("StudentsAnswer"))
                    wpAnswerScore = IIf(IsDBNull(.Item("AnswerScore")) = True, 0, .Item("AnswerScore"))
                    wpQuestionOrderNumber = IIf(IsDBNull(.Item("QuestionOrderNumber")) = True, 0, .Item("QuestionOrderNumber"))

                End While

                ' Cierra el objeto.
                .Close()
                objReader = Nothing
            End With

            ' Cierra la conexión.
            objDBConnection.Close()
            objDBConnection.Dispose()
            objDBConnection = Nothing

        Catch objException
            ' The object is reset before the connection cleanup that follows.
            Me.Dispose()
            objReader = Nothing

            ' Dispose command object.
            objDBCommand.Dispose()

            ' Dispose of the command and connection objects.
            If objDBConnection.State = ConnectionState.Open Then
                objDBConnection.Close()
            End If
            objDBConnection.Dispose()
            objDBConnection = Nothing

            ' The original exception is kept as InnerException, and its message is prefixed with
            ' the type and method name.
            Throw New Exception(Me.GetType.ToString & ".Load: " & objException.Message, objException)
        End Try
    End Sub

    '====================================================
    ' Nombre	:	Update
    ' Proposito	:	Este metodo Actualiza el registro totalmente
    '
    '===============================================================================
    Public Sub Update()

        ' Comandos
        Dim objDBCommand As OleDbCommand
        Dim objDBConnection As OleDbConnection = Nothing
        objDBCommand = Nothing
        Dim strUpdateCommand As String = ""

        strUpdateCommand = wpUpdateQry

        objDBConnection = New OleDbConnection(ConnectionString)

        Try
            objDBConnection.Open()

            ' InvariantCulture keeps the decimal point a dot whatever the machine culture is. For
            ' example, Weight 0, score 0.5, exam 12 and question 5 give "SET [Weight] = Null ...
            ' [AnswerScore] = 0.5 WHERE [idExam] = 12 AND [idQuestion] = 5". A score of 0 becomes
            ' Null, and a score of exactly 1 is written as the integer 1.
            strUpdateCommand = String.Format(System.Globalization.CultureInfo.InvariantCulture, strUpdateCommand, _
                                   IIf(wpWeight = 0, "Null", wpWeight), _
                                  IIf(wpAnswerScore = 0, "Null", IIf(wpAnswerScore = 1, 1, wpAnswerScore)), _
                                 wpExam.Id, _
                                 wpQuestion.Id)

            objDBCommand = New OleDbCommand(strUpdateCommand, objDBConnection)
            ' A blank answer is stored as a database null rather than an empty string, matching
            ' Load, which maps null back to "".
            objDBCommand.Parameters.AddWithValue("@StudentsAnswer", IIf(Trim(wpStudentsAnswer) = "", DBNull.Value, wpStudentsAnswer))
            objDBCommand.ExecuteNonQuery()
            objDBCommand.Dispose()
            objDBCommand = Nothing

            If objDBConnection.State = ConnectionState.Open Then objDBConnection.Close()
            objDBConnection = Nothing
            strUpdateCommand = Nothing

        Catch ex As Exception
            'cerrar la conexion
            If objDBCommand IsNot Nothing Then objDBCommand.Dispose()
            objDBCommand = Nothing

            If objDBConnection.State = ConnectionState.Open Then objDBConnection.Close()
            objDBConnection = Nothing
            strUpdateCommand = Nothing

            ' The message is prefixed with the type name and ".Update", and the original exception
            ' is kept as InnerException.
            Throw New Exception(Me.GetType.ToString & ".Update: " & ex.Message, ex)
        End Try
    End Sub
#End Region

End Class
