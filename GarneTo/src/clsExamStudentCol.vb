' Loads exam results from an OleDb database into a typed list of clsExamStudent objects. A caller
' sets the prm write-only properties it wants to filter by, then calls LoadBy with a True flag for
' each of them; only flagged values reach the WHERE clause, so setting a property without its flag
' changes nothing. LoadBy opens a connection from the module-level ConnectionString, runs the
' grouped query and appends one object per exam-and-student row. The OnInsert, OnSet, OnRemove and
' OnValidate overrides keep every item an exact clsExamStudent.
Imports System.Data.OleDb
Public Class clsExamStudentCol
    Inherits CollectionBase

    ''' <summary>
    ''' Filter values kept from the property setters until LoadBy; having no getters, they are read
    ''' only by LoadBy.
    ''' </summary>
    Private wpIdSchool As UInt32
    Private wpIdClass As UInt32
    Private wpIdExam As UInt32
    Private wpIdStudent As UInt32
    Private wpStudentControlNumber As UInt32
    Private wpExamName As String
    Private wpApplicationDate As Date
    Private wpGenerationDate As Date
    Private wpEvaluationFormatType As UInt32

    ''' <summary>
    ''' String.Format fills {0} with the WHERE text, so any literal brace added to this SQL must be
    ''' doubled. Average multiplies weight over 100 by score times 100, which equals the sum of
    ''' Weight times AnswerScore: weights 60 and 40 with scores 1 and 0.5 give 60 + 20 = 80. Format
    ''' returns it as text, and the LEFT JOIN means an exam with no questions yields a null sum.
    ''' </summary>
    Private wpSelectBy As String = " SELECT         C.[idSchool] " &
                " ,              E.[idClass] " &
                " ,              E.[IdExam] " &
                " ,              E.[EvaluationFormatType] " &
                " ,              E.[ExamTitle]  " &
                " ,              E.[ApplyDate] " &
                " ,              E.[GenerationDate] " &
                " ,              S.[IdStudent], S.Name + ' ' + S.FatherSurname + ' ' + IIf(isnull(S.MotherSurname), '', S.MotherSurname) AS StudentName " &
                " ,              Format(SUM(((EQ.Weight)/(100))*(EQ.AnswerScore)*(100)),""#.#0"") AS Average " &
                " FROM        (( tblExam     AS E " &
                "                LEFT JOIN   tblExam_Question AS EQ " &
                "                ON          E.idExam = EQ.idExam )    " &
                "                                             LEFT JOIN   tblClass AS C  " &
                "                                             ON          C.idClass = E.idClass) " &
                " LEFT JOIN      tblStudent AS S " &
                " ON             S.idStudent = E.idStudent " &
                " WHERE         {0} " &
                " GROUP BY       E.[IdExam] " &
                " ,              E.[ExamTitle] " &
                " ,              E.[ApplyDate] " &
                " ,              E.[GenerationDate] " &
                " ,              S.[IdStudent] " &
                " ,              S.[Name] " &
                " ,              S.[FatherSurname] " &
                " ,              S.[MotherSurname] " &
                " ,              C.[idSchool] " &
                " ,              E.[idClass] " &
                " ,              E.[EvaluationFormatType] " &
                " ORDER BY       E.[ExamTitle] "

#Region "Properties Definition"
    Public WriteOnly Property prmIdSchool() As UInt32
        Set(ByVal Value As UInt32)
            wpIdSchool = Value
        End Set
    End Property
    Public WriteOnly Property prmIdClass() As UInt32
        Set(ByVal Value As UInt32)
            wpIdClass = Value
        End Set
    End Property
    Public WriteOnly Property prmIdExam() As UInt32
        Set(ByVal Value As UInt32)
            wpIdExam = Value
        End Set
    End Property
    Public WriteOnly Property prmIdStudent() As UInt32
        Set(ByVal Value As UInt32)
            wpIdStudent = Value
        End Set
    End Property
    Public WriteOnly Property prmStudentControlNumber() As UInt32
        Set(ByVal Value As UInt32)
            wpStudentControlNumber = Value
        End Set
    End Property
    Public WriteOnly Property prmExamName() As String
        Set(ByVal Value As String)
            wpExamName = Value
        End Set
    End Property
    Public WriteOnly Property prmApplicationDate() As Date
        Set(ByVal Value As Date)
            wpApplicationDate = Value
        End Set
    End Property
    Public WriteOnly Property prmGenerationDate() As Date
        Set(ByVal Value As Date)
            wpGenerationDate = Value
        End Set
    End Property
    Public WriteOnly Property prmEvaluationFormatType() As UInt32
        Set(ByVal Value As UInt32)
            wpEvaluationFormatType = Value
        End Set
    End Property
#End Region

#Region "Default Item property"
    ''' <summary>
    ''' The cast back is sound because OnValidate and OnSet reject anything that is not exactly
    ''' clsExamStudent before it is stored.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As clsExamStudent
        Get
            Return CType(MyBase.list(index), clsExamStudent)
        End Get

        Set(ByVal value As clsExamStudent)
            MyBase.list(index) = value
        End Set
    End Property
#End Region

#Region "Methods Definition"
    ''' <summary>
    ''' Returns the index where the item was stored; CollectionBase runs OnValidate and OnInsert
    ''' first, so a wrong type throws before anything is added.
    ''' </summary>
    Public Function Add(ByVal value As clsExamStudent) As Integer
        Return (MyBase.List.Add(value))
    End Function
    Public Function indexof(ByVal value As clsExamStudent) As Integer
        Return (MyBase.List.IndexOf(value))
    End Function
    Public Sub Remove(ByVal value As clsExamStudent)
        MyBase.List.Remove(Value)
    End Sub
    Public Function Contains(ByVal Value As clsExamStudent) As Boolean

        Return MyBase.List.Contains(Value)
    End Function

#End Region

#Region "Validate Object Before adding"
    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        ' Type.GetType resolves this namespace-qualified name in the calling assembly, and IsNot
        ' compares exact types, so a subclass of clsExamStudent is rejected too.
        If value.GetType IsNot Type.GetType("GarneTo.clsExamStudent") Then
            Throw New ArgumentException("Value must be of type clsExamStudent.", "value")
        End If
    End Sub
    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        If value.GetType IsNot Type.GetType("GarneTo.clsExamStudent") Then
            Throw New ArgumentException("Value must be of type clsExamStudent.", "value")
        End If
    End Sub
    Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        If newValue.GetType IsNot Type.GetType("GarneTo.clsExamStudent") Then
            Throw New ArgumentException("newValue must be of type clsExamStudent.", "newValue")
        End If
    End Sub
    ''' <summary>
    ''' CollectionBase calls this before every insert, set and remove, so a Nothing item fails here
    ''' at value.GetType with a NullReferenceException rather than an ArgumentException.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByVal value As Object)
        If value.GetType IsNot Type.GetType("GarneTo.clsExamStudent") Then
            Throw New ArgumentException("value must be of type clsExamStudent.")
        End If
    End Sub
#End Region

#Region "Constructor definition"
    Public Sub New()
        wpIdSchool = 0
        wpIdClass = 0
        wpIdExam = 0
        wpIdStudent = 0
        wpStudentControlNumber = 0
        wpExamName = ""
        wpApplicationDate = "1900-01-01"
        wpGenerationDate = "1900-01-01"
    End Sub
#End Region

#Region "Load methods"

    ''' <summary>
    ''' Each flag switches on one filter using the value last set through the matching prm property;
    ''' with no flags every exam row is returned. The list is not cleared first, so a second call
    ''' appends its rows after those of the first.
    ''' </summary>
    Public Sub LoadBy(Optional ByVal _IdSchool As Boolean = False, Optional ByVal _IdClass As Boolean = False, Optional ByVal _IdExam As Boolean = False, Optional ByVal _IdStuden As Boolean = False, Optional ByVal _StudentControlNumber As Boolean = False, Optional ByVal _ExamName As Boolean = False, Optional ByVal _ApplicationDate As Boolean = False, Optional ByVal _GenerationDate As Boolean = False, Optional ByVal _EvaluationFormatType As Boolean = False)
        Dim oConnection As OleDbConnection = Nothing
        Dim oComand As OleDbCommand = Nothing
        Dim oReader As OleDbDataReader = Nothing
        Dim oSelectCmd As String = ""
        Dim wloExamStudent As clsExamStudent = Nothing
        ' Starting from an always-true condition lets every filter below begin with AND, whatever
        ' combination is chosen.
        Dim wlsWhere As String = " 1 = 1 "
        Dim wloParameters As New List(Of OleDbParameter)

        If _IdSchool = True Then
            ' Numeric IDs are written into the SQL text directly; as UInt32 values they render as
            ' plain digits.
            wlsWhere = wlsWhere & " AND C.[idSchool] = " & wpIdSchool
        End If
        If _IdClass = True Then
            wlsWhere = wlsWhere & " AND C.[idClass] = " & wpIdClass
        End If
        If _IdExam = True Then
            wlsWhere = wlsWhere & " AND E.[idExam] = " & wpIdExam
        End If
        If _IdStuden = True Then
            wlsWhere = wlsWhere & " AND S.[idStudent] = " & wpIdStudent
        End If
        If _StudentControlNumber = True Then
            wlsWhere = wlsWhere & " AND S.[AlumnControlNumber] = " & wpStudentControlNumber
        End If
        If _ExamName = True Then
            ' LIKE treats wildcard characters in the exam name as patterns; a name without any
            ' matches only an identical title.
            wlsWhere = wlsWhere & " AND E.[ExamTitle] like ?"
            ' OleDb binds parameters by position, not by name, so each parameter is added in the
            ' same order as its ? appears in the WHERE text; reordering these blocks must keep the
            ' two in step.
            wloParameters.Add(New OleDbParameter("@ExamTitle", OleDbType.VarWChar) With {.Value = wpExamName})
        End If
        If _ApplicationDate = True Then
            wlsWhere = wlsWhere & " AND E.[ApplyDate] = ?"
            wloParameters.Add(New OleDbParameter("@ApplyDate", OleDbType.Date) With {.Value = wpApplicationDate})
        End If
        If _GenerationDate = True Then
            wlsWhere = wlsWhere & " AND E.[GenerationDate] = ?"
            wloParameters.Add(New OleDbParameter("@GenerationDate", OleDbType.Date) With {.Value = wpGenerationDate})
        End If
        If _EvaluationFormatType = True Then
            wlsWhere = wlsWhere & " AND E.[EvaluationFormatType] = " & wpEvaluationFormatType
        End If

        oSelectCmd = wpSelectBy
        oSelectCmd = String.Format(oSelectCmd, wlsWhere)

        ' ConnectionString comes from clsGeneral and stays empty until Inicialize finds the
        ' database file; Open then fails inside the Try and the error is rethrown wrapped.
        oConnection = New OleDbConnection(ConnectionString)
        oComand = New OleDbCommand(oSelectCmd, oConnection)
        oComand.Parameters.AddRange(wloParameters.ToArray())

        Try
            'Open Connection
            oConnection.Open()
            oReader = oComand.ExecuteReader

            While oReader.Read
                wloExamStudent = New clsExamStudent
                With wloExamStudent
                    ' IIf evaluates both arguments before choosing, which is harmless here because
                    ' reading the same column twice returns the same value.
                    .IdExam = IIf(IsDBNull(oReader("idExam")), 0, oReader("idExam"))
                    .ExamName = IIf(IsDBNull(oReader("ExamTitle")), "", oReader("ExamTitle"))
                    If IsDBNull(oReader("GenerationDate")) = True Then
                        .GenerationDate = "1900-01-01"
                    Else
                        .GenerationDate = oReader("GenerationDate")
                    End If
                    If IsDBNull(oReader("ApplyDate")) = True Then
                        .ApplicationDate = "1900-01-01"
                    Else
                        .ApplicationDate = oReader("ApplyDate")
                    End If
                    If IsDBNull(oReader("idStudent")) = True Then
                        .IdStudent = 0
                    Else
                        .IdStudent = oReader("idStudent")
                    End If
                    .StudentName = IIf(IsDBNull(oReader("StudentName")), "", oReader("StudentName"))
                    If IsDBNull(oReader("Average")) = True Then
                        .Average = 0
                    Else
                        ' Average arrives as text from the query's Format call, so an empty string
                        ' is mapped to zero before the implicit conversion to Double.
                        If oReader("Average") = "" Then
                            .Average = 0
                        Else
                            .Average = oReader("Average")
                        End If
                    End If
                End With
                Me.Add(wloExamStudent)
                wloExamStudent = Nothing
            End While
            oReader.Close()
            oReader = Nothing
            oComand.Dispose()
            oComand = Nothing
            If oConnection.State = ConnectionState.Open Then
                oConnection.Close()
            End If
            oConnection = Nothing
        Catch ex As Exception
            ' The reader is still Nothing if Open or ExecuteReader threw; the command and
            ' connection were created before the Try, so they exist here.
            If oReader IsNot Nothing Then
                oReader.Close()
            End If
            oReader = Nothing
            oComand.Dispose()
            oComand = Nothing
            If oConnection.State = ConnectionState.Open Then
                oConnection.Close()
            End If
            oConnection = Nothing
            ' The message gains this type's full name and the method name, and the original
            ' exception is kept as InnerException.
            Throw New Exception(Me.GetType.ToString & ".LoadBy: " & ex.Message, ex)
        End Try
    End Sub

#End Region

End Class
