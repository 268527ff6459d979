' Holds clsHistoryQuestion objects in a typed list and fills it from the tblHistoryQuestion table
' through OleDb. Load appends every row of the table. LoadBy appends only the rows that match the
' criteria a caller switches on with Boolean flags, comparing against values stored earlier
' through the write-only properties. Those values live in instance fields, so they must be set
' before LoadBy runs and they persist between calls. Neither load clears the list, and both map
' each row to a new object, turning database nulls into 0, an empty string or False.
Imports System.Data.OleDb

Public Class clsHistoryQuestionsCol

#Region "Common properties"
    Inherits System.Collections.CollectionBase
    ''' <summary>
    ''' Indexes the underlying list directly, so an index outside 0 to Count-1 throws from the list.
    ''' The setter passes through OnValidate and OnSet before the element is replaced.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As clsHistoryQuestion
        Get
            Return Me.List.Item(index)
        End Get
        Set(ByVal Value As clsHistoryQuestion)
            Me.List.Item(index) = Value
        End Set
    End Property
    
    ''' <summary>
    ''' Returns the zero-based position where the item was stored. CollectionBase runs OnValidate
    ''' and OnInsert first, so a value of the wrong type throws before it reaches the list.
    ''' </summary>
    Public Function Add(ByVal value As clsHistoryQuestion) As Integer
        Return Me.List.Add(value)
    End Function

    ''' <summary>
    ''' Matches with Equals on the stored objects and returns -1 when the value is absent. No type
    ''' check runs for this lookup or for Contains.
    ''' </summary>
    Public Function indexof(ByVal value As clsHistoryQuestion) As Integer
        Return Me.List.IndexOf(value)
    End Function

    ''' <summary>
    ''' CollectionBase validates the value and throws ArgumentException when it is not in the list.
    ''' When duplicates exist, only the first match is removed.
    ''' </summary>
    Public Sub Remove(ByVal value As clsHistoryQuestion)
        Me.List.Remove(value)
    End Sub

    Public Function Contains(ByVal Value As clsHistoryQuestion) As Boolean
        Return Me.List.Contains(Value)
    End Function

    ''' <summary>
    ''' The test requires the exact runtime type named GarneTo.clsHistoryQuestion, so instances of a
    ''' derived class are rejected. The same test guards removal, replacement and validation below.
    ''' </summary>
    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        If Not value.GetType Is System.Type.GetType("GarneTo.clsHistoryQuestion") Then
            Throw New ArgumentException("Value must be of type clsHistoryQuestion.", "value")
        End If
    End Sub

    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        If Not value.GetType Is System.Type.GetType("GarneTo.clsHistoryQuestion") Then
            Throw New ArgumentException("Value must be of type clsHistoryQuestion.", "value")
        End If
    End Sub

    ''' <summary>
    ''' Only the incoming value is tested; the element being replaced is not examined.
    ''' </summary>
    Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        If Not newValue.GetType Is System.Type.GetType("GarneTo.clsHistoryQuestion") Then
            Throw New ArgumentException("newValue must be of type clsHistoryQuestion.", "newValue")
        End If
    End Sub

    ''' <summary>
    ''' CollectionBase calls this before every insert, remove and set, so the hooks above repeat its
    ''' test. A Nothing value fails at GetType instead of producing the ArgumentException.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByVal value As Object)
        If Not value.GetType Is System.Type.GetType("GarneTo.clsHistoryQuestion") Then
            Throw New ArgumentException("value must be of type clsHistoryQuestion.")
        End If
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub
#End Region
#Region "Private properties"
    ''' <summary>
    ''' Both loads use this column list. LoadBy appends its WHERE clause directly to this text, so
    ''' the text must end at the table name. Every column read by name in the two loops must appear
    ''' here.
    ''' </summary>
    Private wpSqlAccessSelectAll As String = " SELECT [idExam] " & _
     " ,[idQuestion] " & _
     " ,[idReference] " & _
     " ,[idTheme] " & _
     " ,[idSubTheme] " & _
     " ,[QuestionText] " & _
     " ,[QuestionDetailText] " & _
     " ,[QuestionExplanation] " & _
     " ,[QuestionFormatType] " & _
     " ,[IncludesVideo] " & _
     " ,[IncludesAudio] " & _
     " ,[IncludesImage] " & _
     " ,[Media] " & _
     " ,[Origin] " & _
     " ,[ComplexityLevel] " & _
     " ,[ObligatedInclusion] " & _
     " ,[QuestionTime] " & _
     " FROM tblHistoryQuestion "

    ''' <summary>
    ''' These are the filter values for LoadBy, and each one is used only when its flag is passed as
    ''' True. They start at zero, empty or False and keep their last value across calls.
    ''' </summary>
    Private wpidExam As UInteger = 0
    Private wpidReference As UInteger = 0
    Private wpidTheme As UInteger = 0
    Private wpidSubTheme As UInteger = 0
    Private wpQuestionText As String = ""
    Private wpQuestionDetailText As String = ""
    Private wpQuestionExplanation As String = ""
    Private wpQuestionFormatType As Short = 0
    Private wpIncludesVideo As Boolean = False
    Private wpIncludesAudio As Boolean = False
    Private wpIncludesImage As Boolean = False
    Private wpMedia As String = ""
    Private wpOrigin As Short = 0
    Private wpComplexityLevel As Short = 0
    Private wpObligatedInclusion As Boolean = False
    Private wpQuestionTime As Integer = 0

#End Region
    Public WriteOnly Property idExam() As UInteger
        Set(ByVal Value As UInteger)
            wpidExam = Value
        End Set
    End Property
    Public WriteOnly Property idReference() As UInteger
        Set(ByVal Value As UInteger)
            wpidReference = Value
        End Set
    End Property
    Public WriteOnly Property idTheme() As UInteger
        Set(ByVal Value As UInteger)
            wpidTheme = Value
        End Set
    End Property
    Public WriteOnly Property idSubTheme() As UInteger
        Set(ByVal Value As UInteger)
            wpidSubTheme = Value
        End Set
    End Property
    ''' <summary>
    ''' The three free-text setters trim their input, so LoadBy searches for the trimmed text.
    ''' </summary>
    Public WriteOnly Property QuestionText() As String
        Set(ByVal Value As String)
            wpQuestionText = Trim(Value)
        End Set
    End Property
    Public WriteOnly Property QuestionDetailText() As String
        Set(ByVal Value As String)
            wpQuestionDetailText = Trim(Value)
        End Set
    End Property
    Public WriteOnly Property QuestionExplanation() As String
        Set(ByVal Value As String)
            wpQuestionExplanation = Trim(Value)
        End Set
    End Property
    Public WriteOnly Property QuestionFormatType() As Short
        Set(ByVal Value As Short)
            wpQuestionFormatType = Value
        End Set
    End Property
    Public WriteOnly Property IncludesVideo() As Boolean
        Set(ByVal Value As Boolean)
            wpIncludesVideo = Value
        End Set
    End Property
    Public WriteOnly Property IncludesAudio() As Boolean
        Set(ByVal Value As Boolean)
            wpIncludesAudio = Value
        End Set
    End Property
    Public WriteOnly Property IncludesImage() As Boolean
        Set(ByVal Value As Boolean)
            wpIncludesImage = Value
        End Set
    End Property
    ''' <summary>
    ''' Media is stored untrimmed and compared for exact equality, so leading or trailing spaces
    ''' change the match.
    ''' </summary>
    Public WriteOnly Property Media() As String
        Set(ByVal Value As String)
            wpMedia = Value
        End Set
    End Property
    Public WriteOnly Property Origin() As Short
        Set(ByVal Value As Short)
            wpOrigin = Value
        End Set
    End Property
    Public WriteOnly Property ComplexityLevel() As Short
        Set(ByVal Value As Short)
            wpComplexityLevel = Value
        End Set
    End Property
    Public WriteOnly Property ObligatedInclusion() As Boolean
        Set(ByVal Value As Boolean)
            wpObligatedInclusion = Value
        End Set
    End Property
    Public WriteOnly Property QuestionTime() As Integer
        Set(ByVal Value As Integer)
            wpQuestionTime = Value
        End Set
    End Property


    ''' <summary>
    ''' Reads every row of tblHistoryQuestion and appends one object per row. Earlier contents are
    ''' kept, so a second call doubles the list.
    ''' </summary>
    Public Sub Load()
        Dim cn As OleDbConnection = Nothing
        Dim cmd As OleDbCommand = Nothing
        Dim dr As OleDbDataReader = Nothing
        Dim obj As clsHistoryQuestion
        Try
            ' The connection string comes from clsGeneral. Opening inside the Try sends a bad
            ' string or an unreachable database to the Catch below.
            cn = New OleDbConnection(clsGeneral.ConnectionString)
            cn.Open()
            cmd = New OleDbCommand(wpSqlAccessSelectAll, cn)
            dr = cmd.ExecuteReader
            With dr
                ' Read has already returned True here, so the HasRows test that follows always
                ' passes inside the loop.
                Do While .Read
                    If .HasRows Then
                        obj = New clsHistoryQuestion
                        ' IIf evaluates both arguments and returns Object, which is converted to
                        ' the property type on assignment. A null becomes 0 for numbers, an empty
                        ' string for text and False for flags.
                        obj.idExam = IIf(IsDBNull(.Item("idExam")), 0, .Item("idExam"))
                        obj.idQuestion = IIf(IsDBNull(.Item("idQuestion")), 0, .Item("idQuestion"))
                        obj.idReference = IIf(IsDBNull(.Item("idReference")), 0, .Item("idReference"))
                        obj.idTheme = IIf(IsDBNull(.Item("idTheme")), 0, .Item("idTheme"))
                        obj.idSubTheme = IIf(IsDBNull(.Item("idSubTheme")), 0, .Item("idSubTheme"))
                        obj.QuestionText = IIf(IsDBNull(.Item("QuestionText")), "", .Item("QuestionText"))
                        obj.QuestionDetailText = IIf(IsDBNull(.Item("QuestionDetailText")), "", .Item("QuestionDetailText"))
                        obj.QuestionExplanation = IIf(IsDBNull(.Item("QuestionExplanation")), "", .Item("QuestionExplanation"))
                        obj.QuestionFormatType = IIf(IsDBNull(.Item("QuestionFormatType")), 0, .Item("QuestionFormatType"))
                        obj.IncludesVideo = IIf(IsDBNull(.Item("IncludesVideo")), False, .Item("IncludesVideo"))
                        obj.IncludesAudio = IIf(IsDBNull(.Item("IncludesAudio")), False, .Item("IncludesAudio"))
                        obj.IncludesImage = IIf(IsDBNull(.Item("IncludesImage")), False, .Item("IncludesImage"))
                        obj.Media = IIf(IsDBNull(.Item("Media")), "", .Item("Media"))
                        obj.Origin = IIf(IsDBNull(.Item("Origin")), 0, .Item("Origin"))
                        obj.ComplexityLevel = IIf(IsDBNull(.Item("ComplexityLevel")), 0, .Item("ComplexityLevel"))
                        obj.ObligatedInclusion = IIf(IsDBNull(.Item("ObligatedInclusion")), False, .Item("ObligatedInclusion"))
                        obj.QuestionTime = IIf(IsDBNull(.Item("QuestionTime")), 0, .Item("QuestionTime"))
                        ' Add runs the type checks above before the object is stored.
                        Add(obj)
                        obj = Nothing
                    End If
                Loop
            End With
            ' On the success path, cleanup closes the reader first and then disposes the command
            ' and the connection.
            dr.Close()
            dr = Nothing
            cmd.Dispose()
            cmd = Nothing
            cn.Close()
            cn.Dispose()
            cn = Nothing
        Catch ex As Exception
            dr = Nothing
            cmd = Nothing
            ' Only an open connection is released here, so a failure inside the constructor or in
            ' Open skips this step.
            If cn IsNot Nothing AndAlso cn.State = ConnectionState.Open Then
                cn.Dispose()
                cn.Close()
            End If
            cn = Nothing
            ' The new message is the full type name, then ".Load: ", then the original message.
            ' The original exception is kept as InnerException.
            Throw New Exception(Me.GetType.ToString & ".Load: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Each Boolean argument switches on one filter, and the value compared comes from the matching
    ''' write-only property, not from the argument. Example: after setting idTheme = 5 and
    ''' QuestionText = " it's ", LoadBy(idTheme:=True, QuestionText:=True) adds WHERE 1 = 1 AND
    ''' [idTheme] = 5 AND [QuestionText] LIKE '%it''s%'. With no flags set, it returns the same rows
    ''' as Load.
    ''' </summary>
    Public Sub LoadBy(Optional ByRef idExam As Boolean = False, _
    Optional ByRef idReference As Boolean = False, _
    Optional ByRef idTheme As Boolean = False, _
    Optional ByRef idSubTheme As Boolean = False, _
    Optional ByRef QuestionText As Boolean = False, _
    Optional ByRef QuestionDetailText As Boolean = False, _
    Optional ByRef QuestionExplanation As Boolean = False, _
    Optional ByRef QuestionFormatType As Boolean = False, _
    Optional ByRef IncludesVideo As Boolean = False, _
    Optional ByRef IncludesAudio As Boolean = False, _
    Optional ByRef IncludesImage As Boolean = False, _
    Optional ByRef Media As Boolean = False, _
    Optional ByRef Origin As Boolean = False, _
    Optional ByRef ComplexityLevel As Boolean = False, _
    Optional ByRef ObligatedInclusion As Boolean = False, _
    Optional ByRef QuestionTime As Boolean = False)
        Dim cn As OleDbConnection = Nothing
        Dim cmd As OleDbCommand = Nothing
        Dim dr As OleDbDataReader = Nothing
        Dim obj As clsHistoryQuestion
        ' A condition that is always true lets each criterion be appended with a leading AND,
        ' whichever flags are set.
        Dim wwhere As String = " WHERE 1 = 1 "

        Try
            cn = New OleDbConnection(clsGeneral.ConnectionString)
            cn.Open()
            If idExam Then
                ' Numeric filter values are concatenated into the SQL text as their string form.
                wwhere &= " AND [idExam] = " & wpidExam
            End If
            If idReference Then
                wwhere &= " AND [idReference] = " & wpidReference
            End If
            If idTheme Then
                wwhere &= " AND [idTheme] = " & wpidTheme
            End If
            If idSubTheme Then
                wwhere &= " AND [idSubTheme] = " & wpidSubTheme
            End If
            If QuestionText Then
                ' Single quotes are doubled so the text stays inside the SQL literal, and the % on
                ' both sides makes this a contains match.
                wwhere &= " AND [QuestionText] LIKE '%" & wpQuestionText.Replace("'", "''") & "%'"
            End If
            If QuestionDetailText Then
                wwhere &= " AND [QuestionDetailText] LIKE '%" & wpQuestionDetailText.Replace("'", "''") & "%'"
            End If
            If QuestionExplanation Then
                wwhere &= " AND [QuestionExplanation] LIKE '%" & wpQuestionExplanation.Replace("'", "''") & "%'"
            End If
            If QuestionFormatType Then
                wwhere &= " AND [QuestionFormatType] = " & wpQuestionFormatType
            End If
            If IncludesVideo Then
                ' Flag filters are written as TRUE or FALSE literals, chosen from the stored
                ' Boolean.
                wwhere &= " AND [IncludesVideo] = " & IIf(wpIncludesVideo, "TRUE", "FALSE")
            End If
            If IncludesAudio Then
                wwhere &= " AND [IncludesAudio] = " & IIf(wpIncludesAudio, "TRUE", "FALSE")
            End If
            If IncludesImage Then
                wwhere &= " AND [IncludesImage] = " & IIf(wpIncludesImage, "TRUE", "FALSE")
            End If
            If Media Then
                ' Media is the only criterion sent as a parameter. OleDb binds ? placeholders by
                ' position, so this works because it is the only placeholder in the statement.
                wwhere &= " AND [Media] = ?"
            End If
            If Origin Then
                wwhere &= " AND [Origin] = " & wpOrigin
            End If
            If ComplexityLevel Then
                wwhere &= " AND [ComplexityLevel] = " & wpComplexityLevel
            End If
            If ObligatedInclusion Then
                wwhere &= " AND [ObligatedInclusion] = " & IIf(wpObligatedInclusion, "TRUE", "FALSE")
            End If
            If QuestionTime Then
                wwhere &= " AND [QuestionTime] = " & wpQuestionTime

            End If

            cmd = New OleDbCommand(wpSqlAccessSelectAll & wwhere, cn)
            ' The parameter is added under the same condition as its placeholder, which keeps
            ' their counts equal. The name @Media plays no part in binding.
            If Media Then
                cmd.Parameters.AddWithValue("@Media", wpMedia)
            End If
            dr = cmd.ExecuteReader
            With dr
                Do While .Read
                    ' The row mapping is identical to Load, so any change to the columns has to be
                    ' made in both loops.
                    If .HasRows Then
                        obj = New clsHistoryQuestion
                        obj.idExam = IIf(IsDBNull(.Item("idExam")), 0, .Item("idExam"))
                        obj.idQuestion = IIf(IsDBNull(.Item("idQuestion")), 0, .Item("idQuestion"))
                        obj.idReference = IIf(IsDBNull(.Item("idReference")), 0, .Item("idReference"))
                        obj.idTheme = IIf(IsDBNull(.Item("idTheme")), 0, .Item("idTheme"))
                        obj.idSubTheme = IIf(IsDBNull(.Item("idSubTheme")), 0, .Item("idSubTheme"))
                        obj.QuestionText = IIf(IsDBNull(.Item("QuestionText")), "", .Item("QuestionText"))
                        obj.QuestionDetailText = IIf(IsDBNull(.Item("QuestionDetailText")), "", .Item("QuestionDetailText"))
                        obj.QuestionExplanation = IIf(IsDBNull(.Item("QuestionExplanation")), "", .Item("QuestionExplanation"))
                        obj.QuestionFormatType = IIf(IsDBNull(.Item("QuestionFormatType")), 0, .Item("QuestionFormatType"))
                        obj.IncludesVideo = IIf(IsDBNull(.Item("IncludesVideo")), False, .Item("IncludesVideo"))
                        obj.IncludesAudio = IIf(IsDBNull(.Item("IncludesAudio")), False, .Item("IncludesAudio"))
                        obj.IncludesImage = IIf(IsDBNull(.Item("IncludesImage")), False, .Item("IncludesImage"))
                        obj.Media = IIf(IsDBNull(.Item("Media")), "", .Item("Media"))
                        obj.Origin = IIf(IsDBNull(.Item("Origin")), 0, .Item("Origin"))
                        obj.ComplexityLevel = IIf(IsDBNull(.Item("ComplexityLevel")), 0, .Item("ComplexityLevel"))
                        obj.ObligatedInclusion = IIf(IsDBNull(.Item("ObligatedInclusion")), False, .Item("ObligatedInclusion"))
                        obj.QuestionTime = IIf(IsDBNull(.Item("QuestionTime")), 0, .Item("QuestionTime"))
                        Add(obj)
                        obj = Nothing
                    End If
                Loop
            End With
            dr.Close()
            dr = Nothing
            cmd.Dispose()
            cmd = Nothing
            cn.Close()
            cn.Dispose()
            cn = Nothing
        Catch ex As Exception
            dr = Nothing
            cmd = Nothing
            If cn IsNot Nothing AndAlso cn.State = ConnectionState.Open Then
                cn.Dispose()
                cn.Close()
            End If
            cn = Nothing
            ' Wraps the error in the same way as Load, with ".LoadBy: " as the prefix.
            Throw New Exception(Me.GetType.ToString & ".LoadBy: " & ex.Message, ex)
        End Try
    End Sub
End Class
