Imports System.Data.OleDb
''' <summary>
''' One row of tblQuestion. Load reads it by Id, retired or not: an exam keeps its retired questions.
''' </summary>
Public Class clsQuestion

#Region "Atributos"

    ''' <summary>
    ''' Load sends this value as its only query parameter, so it must be set before Load is called.
    ''' A failed Load resets it to 0, so a retry needs the Id set again.
    ''' </summary>
    Private wpId As UInt32
    ''' <summary>
    ''' Load writes only the Id of this instance, so the field must hold an object when Load runs.
    ''' The constructor's call to Dispose provides one.
    ''' </summary>
    Private wpReference As clsReference
    Private wpTheme As clsTheme
    Private wpSubtheme As clsSubtheme
    Private wpQuestionText As String
    Private wpQuestionDetailText As String
    Private wpQuestionExplanation As String
    ''' <summary>
    ''' Load assigns the raw column value here, and a null column gives 0. The same 0 is what
    ''' Dispose sets.
    ''' </summary>
    Private wpQuestionFormatType As clsEnums.wgEnum_QuestionFormatType
    Private wpIncludesVideo As Boolean
    Private wpIncludesAudio As Boolean
    Private wpIncludesImage As Boolean
    Private wpOrigin As clsEnums.wgEnum_QuestionOrigin
    Private wpComplexityLevel As clsEnums.wgEnum_QuestionComplexityLevel
    Private wpObligatedInclusion As Boolean
    Private wpOutOfUse As Boolean
    ''' <summary>
    ''' A null QuestionTime column loads as 0, the same value as a fresh object.
    ''' </summary>
    Private wpQuestionTime As Integer
    ''' <summary>
    ''' Filled from the [Media] column; no column carries this field's own name.
    ''' </summary>
    Private wpQuestionMediaFileName As String

    ''' <summary>
    ''' Related objects get only their Id; their own Load is not called.
    ''' </summary>
    Private wpSelectQry As String = " SELECT    [idQuestion] " & _
                                    " ,         [idReference] " & _
                                    " ,         [idTheme] " & _
                                    " ,         [idSubtheme] " & _
                                    " ,         [QuestionText] " & _
                                    " ,         [QuestionDetailText] " & _
                                    " ,         [QuestionExplanation] " & _
                                    " ,         [QuestionFormatType] " & _
                                    " ,         [IncludesVideo] " & _
                                    " ,         [IncludesAudio] " & _
                                    " ,         [IncludesImage] " & _
                                    " ,         [Media] " & _
                                    " ,         [Origin] " & _
                                    " ,         [ComplexityLevel] " & _
                                    " ,         [ObligatedInclusion] " & _
                                    " ,         [OutOfUse] " & _
                                    " ,         [QuestionTime] " & _
                                    " FROM      tblQuestion " & _
                                    " WHERE     [idQuestion] = ? "

#End Region

#Region "Propiedades"

    Public Property Id() As UInt32
        Get
            Return wpId
        End Get
        Set(ByVal value As UInt32)
            wpId = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning Nothing here before Load would leave Load nothing to write idReference into. Load
    ''' would then fail and reset the object.
    ''' </summary>
    Public Property Reference() As clsReference
        Get
            Return wpReference
        End Get
        Set(ByVal value As clsReference)
            wpReference = value
        End Set
    End Property

    Public Property Theme() As clsTheme
        Get
            Return wpTheme
        End Get
        Set(ByVal value As clsTheme)
            wpTheme = value
        End Set
    End Property

    Public Property Subtheme() As clsSubtheme
        Get
            Return wpSubtheme
        End Get
        Set(ByVal value As clsSubtheme)
            wpSubtheme = value
        End Set
    End Property

    Public Property QuestionText() As String
        Get
            Return wpQuestionText
        End Get
        Set(ByVal value As String)
            wpQuestionText = value
        End Set
    End Property

    Public Property QuestionDetailText() As String
        Get
            Return wpQuestionDetailText
        End Get
        Set(ByVal value As String)
            wpQuestionDetailText = value
        End Set
    End Property

    Public Property QuestionExplanation() As String
        Get
            Return wpQuestionExplanation
        End Get
        Set(ByVal value As String)
            wpQuestionExplanation = value
        End Set
    End Property

    Public Property QuestionFormatType() As clsEnums.wgEnum_QuestionFormatType
        Get
            Return wpQuestionFormatType
        End Get
        Set(ByVal value As clsEnums.wgEnum_QuestionFormatType)
            wpQuestionFormatType = value
        End Set
    End Property

    Public Property IncludesVideo() As Boolean
        Get
            Return wpIncludesVideo
        End Get
        Set(ByVal value As Boolean)
            wpIncludesVideo = value
        End Set
    End Property

    Public Property IncludesAudio() As Boolean
        Get
            Return wpIncludesAudio
        End Get
        Set(ByVal value As Boolean)
            wpIncludesAudio = value
        End Set
    End Property

    Public Property IncludesImage() As Boolean
        Get
            Return wpIncludesImage
        End Get
        Set(ByVal value As Boolean)
            wpIncludesImage = value
        End Set
    End Property

    Public Property Origin() As clsEnums.wgEnum_QuestionOrigin
        Get
            Return wpOrigin
        End Get
        Set(ByVal value As clsEnums.wgEnum_QuestionOrigin)
            wpOrigin = value
        End Set
    End Property

    Public Property ComplexityLevel() As clsEnums.wgEnum_QuestionComplexityLevel
        Get
            Return wpComplexityLevel
        End Get
        Set(ByVal value As clsEnums.wgEnum_QuestionComplexityLevel)
            wpComplexityLevel = value
        End Set
    End Property

    Public Property ObligatedInclusion() As Boolean
        Get
            Return wpObligatedInclusion
        End Get
        Set(ByVal value As Boolean)
            wpObligatedInclusion = value
        End Set
    End Property

    Public Property OutOfUse() As Boolean
        Get
            Return wpOutOfUse
        End Get
        Set(ByVal value As Boolean)
            wpOutOfUse = value
        End Set
    End Property

    Public Property QuestionTime() As Integer
        Get
            Return wpQuestionTime
        End Get
        Set(ByVal value As Integer)
            wpQuestionTime = value
        End Set
    End Property

    Public Property QuestionMediaFileName() As String
        Get
            Return wpQuestionMediaFileName
        End Get
        Set(ByVal value As String)
            wpQuestionMediaFileName = value
        End Set
    End Property

#End Region

#Region "Constructor y Destructor"

    ''' <summary>
    ''' Running Dispose from the constructor gives every field its default. It also creates the
    ''' related instances whose Id Load fills in.
    ''' </summary>
    Public Sub New()
        Call Dispose()
    End Sub

    ''' <summary>
    ''' Resets every field in place to its default; related objects get fresh instances, never
    ''' Nothing. It touches no connection.
    ''' </summary>
    Public Sub Dispose()
        wpId = 0
        ' A new instance is assigned, not the old one cleared. A caller still holding the previous
        ' Reference object keeps its values.
        wpReference = New clsReference
        wpTheme = New clsTheme
        wpSubtheme = New clsSubtheme
        wpQuestionText = ""
        wpQuestionDetailText = ""
        wpQuestionExplanation = ""
        ' The enum fields are reset to 0, the same value Load uses when their column is null.
        wpQuestionFormatType = 0
        wpIncludesVideo = False
        wpIncludesAudio = False
        wpIncludesImage = False
        wpOrigin = 0
        wpComplexityLevel = 0
        wpObligatedInclusion = False
        wpOutOfUse = False
        wpQuestionTime = 0
        wpQuestionMediaFileName = ""
    End Sub

#End Region

#Region "Métodos de negocio"

    ''' <summary>
    ''' Fills this object from the row whose idQuestion equals Id. It returns nothing. Callers read
    ''' the properties afterwards.
    ''' </summary>
    Public Sub Load()

        ' A new connection is built on each call from clsGeneral.ConnectionString as it stands at
        ' that moment. A blank or broken string fails at Open and takes the Catch path.
        Dim cn As New OleDbConnection(clsGeneral.ConnectionString)
        Dim cmd As New OleDbCommand(wpSelectQry, cn)
        Dim reader As OleDbDataReader
        ' OleDb binds parameters by position to the ? in the query, so the name given here plays
        ' no part. The one value fills the single placeholder in the WHERE clause.
        cmd.Parameters.AddWithValue("@Id", wpId)

        Try
            ' Open sits inside the Try, so a connection that cannot open also resets the object
            ' and is rethrown with the class prefix.
            cn.Open()
            cmd.CommandType = CommandType.Text
            reader = cmd.ExecuteReader
            With reader
                ' When no row matches, the fields keep their previous values.
                Do While .Read
                    ' IIf evaluates both branches, so each column is read twice, and the result is
                    ' an Object converted on assignment. For example, idQuestion 7 sets wpId back
                    ' to 7, and a null column would set 0.
                    wpId = IIf(IsDBNull(.Item("idQuestion")), 0, .Item("idQuestion"))
                    ' Only the Id of the existing Reference instance changes. Its other fields
                    ' keep whatever they held.
                    wpReference.Id = IIf(IsDBNull(.Item("idReference")), 0, .Item("idReference"))
                    wpTheme.Id = IIf(IsDBNull(.Item("idTheme")), 0, .Item("idTheme"))
                    wpSubtheme.Id = IIf(IsDBNull(.Item("idSubtheme")), 0, .Item("idSubtheme"))
                    ' A null QuestionText becomes "", matching the default Dispose sets.
                    wpQuestionText = IIf(IsDBNull(.Item("QuestionText")), "", .Item("QuestionText"))
                    wpQuestionDetailText = IIf(IsDBNull(.Item("QuestionDetailText")), "", .Item("QuestionDetailText"))
                    wpQuestionExplanation = IIf(IsDBNull(.Item("QuestionExplanation")), "", .Item("QuestionExplanation"))
                    wpQuestionFormatType = IIf(IsDBNull(.Item("QuestionFormatType")), 0, .Item("QuestionFormatType"))
                    wpIncludesVideo = IIf(IsDBNull(.Item("IncludesVideo")), False, .Item("IncludesVideo"))
                    wpIncludesAudio = IIf(IsDBNull(.Item("IncludesAudio")), False, .Item("IncludesAudio"))
                    wpIncludesImage = IIf(IsDBNull(.Item("IncludesImage")), False, .Item("IncludesImage"))
                    wpOrigin = IIf(IsDBNull(.Item("Origin")), 0, .Item("Origin"))
                    wpComplexityLevel = IIf(IsDBNull(.Item("ComplexityLevel")), 0, .Item("ComplexityLevel"))
                    wpObligatedInclusion = IIf(IsDBNull(.Item("ObligatedInclusion")), False, .Item("ObligatedInclusion"))
                    wpOutOfUse = IIf(IsDBNull(.Item("OutOfUse")), False, .Item("OutOfUse"))
                    wpQuestionTime = IIf(IsDBNull(.Item("QuestionTime")), 0, .Item("QuestionTime"))
                    ' The Media column is stored as QuestionMediaFileName. A null value gives "".
                    wpQuestionMediaFileName = IIf(IsDBNull(.Item("Media")), "", .Item("Media"))
                Loop
                ' The reader is closed before the command and connection are disposed. Each row
                ' read overwrites the fields, so with several rows the last one would stand.
                .Close()
            End With
            ' This cleanup runs only on the success path. The Catch block repeats it for failures.
            cmd.Dispose()
            cn.Close()
            cn.Dispose()

        Catch ex As Exception
            ' On failure the object is reset to its defaults before the error is rethrown.
            Call Dispose()
            reader = Nothing
            cmd.Dispose()
            ' The state check is needed because the failure may have happened in Open itself,
            ' leaving nothing to close.
            If cn.State = ConnectionState.Open Then cn.Close()
            cn.Dispose()
            ' The new message starts with the full type name and ".Load: ", then the original
            ' message. For example, a provider error "X" reads "<type>.Load: X". The original
            ' exception is kept as InnerException.
            Throw New Exception(Me.GetType.ToString & ".Load: " & ex.Message, ex)
        End Try

    End Sub

#End Region

End Class
