Imports System.Data.OleDb

''' <summary>
''' Esta clase colecciona objetos tipo clsExam_Question
''' </summary>
''' <remarks></remarks>
Public Class clsExam_QuestionsCol
    Inherits CollectionBase

#Region "Attributes."
    '===============================================
    '       ATRIBUTOS
    '===============================================
    Private wpIdExam As UInteger
#End Region

#Region "Declaración de Variables:"
    ''' <summary>
    ''' Query for Load. The LEFT JOIN to tblAnswer yields one row per answer, so a question with
    ''' several answers in use appears once per answer. The OutOfUse test also keeps questions with
    ''' no answer row, because A.OutOfUse is null for them. A question linked to several readings is
    ''' repeated once per reading. Rows come back sorted by QuestionOrderNumber.
    ''' </summary>
    Private wpSelectQry As String = " " & _
    "SELECT      EQ.idExam, EQ.idQuestion, A.idAnswer, Weight, StudentsAnswer, AnswerScore, QuestionOrderNumber, RQ.idReading " & _
    " FROM     (( tblExam_Question EQ " & _
    " INNER JOIN  tblquestion Q " & _
    " ON          EQ.idQuestion = Q.idQuestion ) " & _
    " LEFT JOIN   tblAnswer A " & _
    " ON          EQ.idQuestion = A.idQuestion ) " & _
    " LEFT JOIN   tblReading_Question AS RQ ON EQ.idQuestion = RQ.idQuestion " & _
    " WHERE       (EQ.idExam = {0}) " & _
    " AND         ((A.OutOfUse = FALSE) OR (isnull(A.OutOfUse))) " & _
    " ORDER BY    QuestionOrderNumber "

    ''' <summary>
    ''' Query for LoadExamAndQuestions. It has no answer join, so rows repeat only when a question
    ''' is linked to several readings.
    ''' </summary>
    Private wpSelectCommand As String = " " & _
    "SELECT             EQ.[idExam]  ," & _
    "                  EQ.[idQuestion]  ," & _
    "                  EQ.[Weight]  ," & _
    "                  EQ.[StudentsAnswer]  ," & _
    "                  EQ.[AnswerScore]  ," & _
    "                  EQ.[QuestionOrderNumber]  ," & _
    "                  RQ.[idReading]  " & _
    "FROM               tblExam_Question As EQ  " & _
    "LEFT JOIN          tblReading_Question As RQ  " & _
    "ON                 RQ.[idQuestion] = EQ.[idQuestion]  " & _
    "WHERE              EQ.[idExam] = {0} "

    ''' <summary>
    ''' Query for LoadExamQuestions. The INNER JOIN to tblExam returns no rows when the exam record
    ''' is missing, even if tblExam_Question still has rows for that id.
    ''' </summary>
    Private wpSelectExam_Questions As String = " " & _
    "SELECT     EQ.[idExam]  ," & _
    "          EQ.[idQuestion]   ," & _
    "          EQ.[QuestionOrderNumber]  " & _
    "FROM       tblExam_Question As EQ  " & _
    "INNER JOIN tblExam As E  " & _
    "ON         E.[idExam] = EQ.[idExam]  " & _
    "WHERE      E.[idExam] = {0} "

#End Region

#Region "Propiedades"
    ''' <summary>
    ''' Read by all three load methods to select the exam. It defaults to 0.
    ''' </summary>
    Public Property IdExam() As UInteger
        Get
            Return wpIdExam
        End Get
        Set(ByVal Value As UInteger)
            wpIdExam = Value
        End Set
    End Property

    Default Public Property Item(ByVal index As Integer) As clsExam_Question

        Get
            ' The appropriate item is retrieved from the List object and
            ' explicitly cast to the clsExam_Question type, then returned to the 
            ' caller.
            Return CType(List(index), clsExam_Question)
        End Get
        Set(ByVal Value As clsExam_Question)
            ' Replaces the item at index with the new value.
            List(index) = Value
        End Set
    End Property
#End Region

#Region "Metodos Publicos."

    ''' <summary>
    ''' Agrega un objeto tipo clsExam_Question a la colección
    ''' </summary>
    ''' <param name="value">Objeto a agregar</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Add(ByVal value As clsExam_Question) As Integer
        ' The Add method passes the new value to the List object.  The
        ' return value from List.Add is the index of the newly added
        ' member, so it is passed back to the caller.
        Return (List.Add(value))
    End Function

    ''' <summary>
    ''' Regresa la posición de un objeto de la colección.
    ''' </summary>
    ''' <param name="value">Objeto a obtener la posición</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function indexof(ByVal value As clsExam_Question) As Integer
        ' Returns the index of the passed-in value, as found by List.IndexOf.
        indexof = List.IndexOf(value)
    End Function

    ''' <summary>
    ''' Quita de la colección al objeto que se le indica.
    ''' </summary>
    ''' <param name="value">Objeto a quitar de la colección</param>
    ''' <remarks></remarks>
    Public Sub Remove(ByVal value As clsExam_Question)
        ' Passes the item to be removed to the List object.  The 
        ' item will be removed, and all items after it will be moved up
        ' one position in the list.
        List.Remove(value)
    End Sub

    ''' <summary>
    ''' Verifica si un objeto ya se encuentra en la colección.
    ''' </summary>
    ''' <param name="Value">Objeto a analizar</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Contains(ByVal Value As clsExam_Question) As Boolean
        Return List.Contains(Value)
    End Function

    ''' <summary>
    ''' The same exact-type check as the other hooks. Add and the Item setter both pass through here
    ''' or through OnSet.
    ''' </summary>
    Protected Overrides Sub OnInsert( _
    ByVal index As Integer, _
    ByVal value As Object)
        ' Override for the CollectionBase.OnInsert method.
        ' value is checked to be of type clsExam_Question.
        If Not value.GetType() Is Type.GetType("GarneTo.clsExam_Question") Then
            Throw New ArgumentException( _
                "Value must be of type clsExam_Question.", "value")
        End If
    End Sub

    Protected Overrides Sub OnRemove( _
        ByVal index As Integer, _
        ByVal value As Object)
        ' Override for the CollectionBase.OnRemove method.
        ' Value is checked to be of type clsExam_Question.
        If Not value.GetType() Is Type.GetType("GarneTo.clsExam_Question") Then
            Throw New ArgumentException( _
                "Value must be of type clsExam_Question.", "value")
        End If
    End Sub

    Protected Overrides Sub OnSet( _
        ByVal index As Integer, _
        ByVal oldValue As Object, _
        ByVal newValue As Object)
        ' Override for the CollectionBase.OnSet method.
        ' newValue is checked to be of type clsExam_Question.
        If Not newValue.GetType() Is Type.GetType("GarneTo.clsExam_Question") Then
            Throw New ArgumentException( _
                "newValue must be of type clsExam_Question.", "newValue")
        End If
    End Sub

    Protected Overrides Sub OnValidate(ByVal value As Object)
        ' Override for the CollectionBase.OnValidate method.
        ' Value is checked to be of type clsExam_Question.

        If Not value.GetType() Is Type.GetType("GarneTo.clsExam_Question") Then
            Throw New ArgumentException( _
                "value must be of type clsExam_Question.")
        End If
    End Sub
#End Region

#Region "procedures"
    ''' <summary>
    ''' Este metodo carga la coleccion en base al idexamen
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Load(Optional ByVal LoadQuestion As Boolean = False, _
                    Optional ByVal LoadAnswer As Boolean = False, _
                    Optional ByVal LoadReading As Boolean = False)
        '====================================================
        ' Procedure	:	Load
        ' Purpose	:	Este metodo carga la coleccion en base al idexamen
        '
        ' Inputs	:   examen._Id()
        ' Globals   :	Ninguno
        ' Returns	:
        ' Date/Time	:	Dic 07, 2011
        ' History	:	short description of any modifications to this
        '               procedure along with when and whom.
        '===============================================================================
        ' Parameters:
        '===============================================================================

        ' Conjunto de datos
        Dim objReader As OleDbDataReader
        Dim objExam_Question As clsExam_Question
        Dim objException As Exception

        ' Comandos.
        Dim objDBCommand As OleDbCommand
        Dim objDBConnection As OleDbConnection

        ' IdExam 12 gives "(EQ.idExam = 12)".
        Dim strSelect As String = String.Format(wpSelectQry, IdExam.ToString)

        ' Establece la conexión y comandos.
        objDBConnection = New OleDbConnection(ConnectionString)
        objDBCommand = New OleDbCommand(strSelect, objDBConnection)

        objDBCommand.CommandType = CommandType.Text

        ' Intenta abrir una conexión hacia la base de datos.
        Try
            objDBConnection.Open()

            ' Crea el objeto dataset.   
            objReader = objDBCommand.ExecuteReader()

            ' Procesa las filas devueltas en el conjunto de datos.
            ' ----------------------------------------------------------------------------------
            ' Recorre cada una de las filas en el dataset (solo debe pasar por aqui una vez).
            With objReader
                While .Read
                    ' A new object is created for every row. Items already in the collection are
                    ' kept, so Load appends to it.
                    objExam_Question = New clsExam_Question


                    ' Conffigura los Objetos
                    objExam_Question.Exam.Id = IIf(IsDBNull(.Item("idExam")) = True, 0, .Item("idExam"))
                    objExam_Question.Question.Id = IIf(IsDBNull(.Item("idQuestion")) = True, 0, .Item("idQuestion"))
                    objExam_Question.Answer.Id = IIf(IsDBNull(.Item("idAnswer")) = True, 0, .Item("idAnswer"))

                    objExam_Question.Weight = IIf(IsDBNull(.Item("Weight")) = True, 0, .Item("Weight"))
                    ' This goes through the StudentsAnswer setter. Text that is not XML throws and
                    ' aborts the whole load, while an empty value stays "".
                    objExam_Question.StudentsAnswer = IIf(IsDBNull(.Item("StudentsAnswer")) = True, "", .Item("StudentsAnswer"))
                    objExam_Question.AnswerScore = IIf(IsDBNull(.Item("AnswerScore")) = True, 0, .Item("AnswerScore"))
                    objExam_Question.QuestionOrderNumber = IIf(IsDBNull(.Item("QuestionOrderNumber")) = True, 0, .Item("QuestionOrderNumber"))

                    ' Exam.Load runs once per row, which means one extra query per question.
                    ' Question and Answer are loaded only when the caller asks for them.
                    objExam_Question.Exam.Load()

                    If (LoadQuestion) Then
                        objExam_Question.Question.Load()
                    End If

                    If (LoadAnswer) Then
                        objExam_Question.Answer.Load()
                    End If


                    ' Items added before a failure remain in the collection, because the Catch
                    ' block removes nothing.
                    Me.Add(objExam_Question)
                    objExam_Question = Nothing

                End While
            End With
            objReader = Nothing

            ' Cierra la conexión.
            objDBCommand.Dispose()
            objDBConnection.Close()

            objDBConnection.Dispose()
            objDBConnection = Nothing

        Catch objException
            ' Dispose command object.
            objDBCommand.Dispose()

            ' Dispose of the command and connection objects.
            If objDBConnection.State = ConnectionState.Open Then
                objDBConnection.Close()
            End If
            objDBConnection.Dispose()
            objDBConnection = Nothing

            ' The original exception is kept as InnerException, with the class name and method
            ' prepended to the message.
            Throw New Exception("clsExam_QuestionsCol.Load: " & objException.Message.ToString, objException)
        End Try

    End Sub

    ''' <summary>
    ''' Carga la examen en base al campos de busqueda
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub LoadExamAndQuestions()
        ' Prepara la consulta sql.
        Dim DBCommand As OleDbCommand
        Dim objDBConnection As OleDbConnection
        Dim objDBReader As OleDbDataReader
        Dim strSql As String = ""
        strSql = wpSelectCommand
        ' IdExam 12 gives "EQ.[idExam] = 12". The formatted text goes into a local, so
        ' wpSelectCommand keeps its placeholder and the method can be called more than once.
        strSql = String.Format(strSql, wpIdExam)

        objDBConnection = New OleDbConnection(ConnectionString)
        DBCommand = New OleDbCommand(strSql, objDBConnection)

        DBCommand.CommandType = CommandType.Text
        ' CON DBREADER
        ' ----------------------------------------------------------------------
        Try
            objDBConnection.Open()
            objDBReader = DBCommand.ExecuteReader

            ' Realiza el llenado de datos.
            With objDBReader
                Dim objExam_Question As clsExam_Question

                While .Read
                    objExam_Question = New clsExam_Question
                    ' Extrae las propiedades de la clase.
                    objExam_Question.Exam.Id = IIf(IsDBNull(.Item("idExam")) = True, 0, .Item("idExam"))
                    ' The answer id is not selected by this query, so Answer.Id stays 0 for these
                    ' items.
                    objExam_Question.Question.Id = IIf(IsDBNull(.Item("idQuestion")) = True, 0, .Item("idQuestion"))
                    objExam_Question.Weight = IIf(IsDBNull(.Item("Weight")) = True, 0, .Item("Weight"))
                    ' This goes through the XML-checking setter, so a stored answer that is not
                    ' XML aborts the load.
                    objExam_Question.StudentsAnswer = IIf(IsDBNull(.Item("StudentsAnswer")) = True, "", .Item("StudentsAnswer"))
                    objExam_Question.AnswerScore = IIf(IsDBNull(.Item("AnswerScore")) = True, 0, .Item("AnswerScore"))
                    objExam_Question.QuestionOrderNumber = IIf(IsDBNull(.Item("QuestionOrderNumber")) = True, 0, .Item("QuestionOrderNumber"))

                    'Agrega a la colección
                    objExam_Question.Question.Load()
                    ' Question.Load runs for every row before the item is added. A failure there
                    ' leaves the rows added so far in the collection.
                    Me.Add(objExam_Question)

                    objExam_Question = Nothing
                End While
            End With
            objDBReader = Nothing

            ' Operacion completa, cerrar conexiones.
            DBCommand.Dispose()
            objDBConnection.Close()
            objDBConnection.Dispose()
            objDBConnection = Nothing

        Catch objException As Exception
            ' Si ocurre un error, cerrar conexiones o comandos.
            objDBReader = Nothing
            DBCommand.Dispose()
            objDBConnection.Close()
            objDBConnection.Dispose()
            objDBConnection = Nothing

            ' The original exception is kept as InnerException.
            Throw New Exception("clsExam_QuestionsCol.LoadExamAndQuestions: " & objException.Message.ToString, objException)
        End Try
    End Sub

    ''' <summary>
    ''' Este procedimiento carga la colección de examen_questions en base al ID de examen
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub LoadExamQuestions()

        Dim objCommand As OleDbCommand
        Dim objConn As OleDbConnection = Nothing
        objCommand = Nothing
        Dim objReader As OleDbDataReader = Nothing
        Dim objExam_Question As clsExam_Question
        Dim strSql As String = wpSelectExam_Questions
        Try

            objConn = New OleDbConnection(ConnectionString)
            objConn.Open()

            ' The formatted text goes into a local, so wpSelectExam_Questions is left unchanged.
            strSql = String.Format(strSql, wpIdExam)

            objCommand = New OleDbCommand(strSql, objConn)
            objReader = objCommand.ExecuteReader

            ' Realiza el llenado de datos.
            With objReader
                While .Read
                    objExam_Question = New clsExam_Question
                    ' Extrae las propiedades de la clase.
                    objExam_Question.Exam.Id = IIf(IsDBNull(.Item("idExam")) = True, 0, .Item("idExam"))
                    objExam_Question.Question.Id = IIf(IsDBNull(.Item("idQuestion")) = True, 0, .Item("idQuestion"))
                    ' Only the ids and the order number are filled in. Weight, StudentsAnswer and
                    ' AnswerScore keep their constructor defaults.
                    objExam_Question.QuestionOrderNumber = IIf(IsDBNull(.Item("QuestionOrderNumber")) = True, 0, .Item("QuestionOrderNumber"))
                    Me.Add(objExam_Question)
                    objExam_Question = Nothing
                End While
                ' Cierra el objeto.
                .Close()
                objReader = Nothing
            End With

            ' Cierra el objeto.
            objCommand.Dispose()
            objCommand = Nothing

            If objConn.State = ConnectionState.Open Then
                objConn.Close()
            End If

            objConn.Dispose()
            objConn = Nothing

        Catch ex As Exception

            objReader = Nothing
            If objCommand IsNot Nothing Then objCommand.Dispose()
            objCommand = Nothing
            If objConn IsNot Nothing Then objConn.Dispose()
            objConn = Nothing
            objExam_Question = Nothing
            ' The cause is replaced by a fixed message, and no inner exception is attached.
            Throw New Exception("Error cargando las preguntas del examen")

        End Try


    End Sub
#End Region


End Class
