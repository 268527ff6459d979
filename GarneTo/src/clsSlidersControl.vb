''' <summary>
''' Works out how many questions of each complexity level (basic, intermediate, advanced, complex)
''' an exam should draw for one subject, and whether enough questions exist. verify loads the
''' subject's questions, keeps those matching the chosen themes or subthemes and adds them to
''' per-level tallies in the Num fields. The other entry points build per-level Need counts from
''' proportions, which come from general parameters, from the current needs or from four percentage
''' sliders. They nudge those counts toward CountQuestions with balancer and compare them with the
''' tallies. Proportions, sliders, needs, tallies, shortfalls and the Results code are shared
''' fields, so call order matters: verify must fill the tallies before any need check means
''' anything, and verifyBestOption works from needs left by an earlier call. Results starts at 0,
''' verify sets it to 1 when too few questions match, and the balancing steps set it to 2 when the
''' needs cannot be fitted to the tallies.
''' </summary>
Public Class clsSlidersControl

    Private wpIdSubject As UInt32
    ''' <summary>
    ''' Theme ids to keep; when this is Nothing, verify filters by the subtheme ids instead.
    ''' </summary>
    Private wpIdTheme() As UInt32
    Private wpIdSubtheme() As UInt32
    Private wpCountQuestions As UInt32
    ''' <summary>
    ''' Number of loaded questions that passed the theme or subtheme filter; verify sets it and
    ''' compares it with wpCountQuestions.
    ''' </summary>
    Private wpHasQuestions As UInt32
    Private wpExamType As String
    ''' <summary>
    ''' Result code: 1 comes from QuestionVSmyQuestions and 2 from balancer or balancerOverFlow, and
    ''' balancerOverFlow is the only step that puts it back to 0.
    ''' </summary>
    Private wpResults As Byte
    ''' <summary>
    ''' Questions available per level as tallied by LevelSelection; they are added to rather than
    ''' replaced, so they must be zeroed before a fresh verify.
    ''' </summary>
    Private wpNumBasicQuestions As Integer
    Private wpNumIntermediateQuestions As Integer
    Private wpNumAdvancedQuestions As Integer
    Private wpNumComplexQuestions As Integer
    ''' <summary>
    ''' Fractions of CountQuestions per level; kept in step with the slider fields as slider value =
    ''' proportion × 100.
    ''' </summary>
    Private wpProportionBasicQuestions As Single
    Private wpProportionIntermediateQuestions As Single
    Private wpProportionAdvancedQuestions As Single
    Private wpProportionComplexQuestions As Single
    ''' <summary>
    ''' Target number of questions per level, first CountQuestions × proportion, then corrected by
    ''' balancer or by the theBestOption redistribution.
    ''' </summary>
    Private wpNeedBasicQuestions As Integer
    Private wpNeedIntermediateQuestions As Integer
    Private wpNeedAdvancedQuestions As Integer
    Private wpNeedComplexQuestions As Integer
    ''' <summary>
    ''' Slider positions as whole percentages; gameSlidersControls tries to keep their sum at 100.
    ''' </summary>
    Private wpValueBasicSlider As Integer
    Private wpValueIntermediateSlider As Integer
    Private wpValueAdvancedSlider As Integer
    Private wpValueComplexSlider As Integer
    ''' <summary>
    ''' Shortfall per level, need minus tally, never below 0.
    ''' </summary>
    Private wpDifBasicQuestions As Integer
    Private wpDifIntermediateQuestions As Integer
    Private wpDifAdvancedQuestions As Integer
    Private wpDifComplexQuestions As Integer

    Public Property IdSubject() As UInt32
        Get
            Return wpIdSubject
        End Get
        Set(ByVal value As UInt32)
            wpIdSubject = value
        End Set
    End Property

    Public Property IdTheme() As UInt32()
        Get
            Return wpIdTheme
        End Get
        Set(ByVal value As UInt32())
            wpIdTheme = value
        End Set
    End Property

    Public Property IdSubtheme() As UInt32()
        Get
            Return wpIdSubtheme
        End Get
        Set(ByVal value As UInt32())
            wpIdSubtheme = value
        End Set
    End Property

    Public Property CountQuestions() As UInt32
        Get
            Return wpCountQuestions
        End Get
        Set(ByVal value As UInt32)
            wpCountQuestions = value
        End Set
    End Property

    ''' <summary>
    ''' Only verify writes this value.
    ''' </summary>
    Public ReadOnly Property HasQuestions() As UInt32
        Get
            Return wpHasQuestions
        End Get
    End Property

    Public Property ExamType() As String
        Get
            Return wpExamType
        End Get
        Set(ByVal value As String)
            wpExamType = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only to callers; QuestionVSmyQuestions, balancer and balancerOverFlow write it.
    ''' </summary>
    Public ReadOnly Property Results() As Byte
        Get
            Return wpResults
        End Get
    End Property

    Public Property NumBasicQuestions() As Integer
        Get
            Return wpNumBasicQuestions
        End Get
        Set(ByVal value As Integer)
            wpNumBasicQuestions = value
        End Set
    End Property

    Public Property NumIntermediateQuestions() As Integer
        Get
            Return wpNumIntermediateQuestions
        End Get
        Set(ByVal value As Integer)
            wpNumIntermediateQuestions = value
        End Set
    End Property

    Public Property NumAdvancedQuestions() As Integer
        Get
            Return wpNumAdvancedQuestions
        End Get
        Set(ByVal value As Integer)
            wpNumAdvancedQuestions = value
        End Set
    End Property

    Public Property NumComplexQuestions() As Integer
        Get
            Return wpNumComplexQuestions
        End Get
        Set(ByVal value As Integer)
            wpNumComplexQuestions = value
        End Set
    End Property

    Public Property ProportionBasicQuestions() As Single
        Get
            Return wpProportionBasicQuestions
        End Get
        Set(ByVal value As Single)
            wpProportionBasicQuestions = value
        End Set
    End Property

    Public Property ProportionIntermediateQuestions() As Single
        Get
            Return wpProportionIntermediateQuestions
        End Get
        Set(ByVal value As Single)
            wpProportionIntermediateQuestions = value
        End Set
    End Property

    Public Property ProportionAdvancedQuestions() As Single
        Get
            Return wpProportionAdvancedQuestions
        End Get
        Set(ByVal value As Single)
            wpProportionAdvancedQuestions = value
        End Set
    End Property

    Public Property ProportionComplexQuestions() As Single
        Get
            Return wpProportionComplexQuestions
        End Get
        Set(ByVal value As Single)
            wpProportionComplexQuestions = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only to callers; fillNeedQuestions and balancer write the needs.
    ''' </summary>
    Public ReadOnly Property NeedBasicQuestions() As Integer
        Get
            Return wpNeedBasicQuestions
        End Get
    End Property

    Public ReadOnly Property NeedIntermediateQuestions() As Integer
        Get
            Return wpNeedIntermediateQuestions
        End Get
    End Property

    Public ReadOnly Property NeedAdvancedQuestions() As Integer
        Get
            Return wpNeedAdvancedQuestions
        End Get
    End Property

    Public ReadOnly Property NeedComplexQuestions() As Integer
        Get
            Return wpNeedComplexQuestions
        End Get
    End Property

    Public Property ValueBasicSlider() As Integer
        Get
            Return wpValueBasicSlider
        End Get
        Set(ByVal value As Integer)
            wpValueBasicSlider = value
        End Set
    End Property

    Public Property ValueIntermediateSlider() As Integer
        Get
            Return wpValueIntermediateSlider
        End Get
        Set(ByVal value As Integer)
            wpValueIntermediateSlider = value
        End Set
    End Property

    Public Property ValueAdvancedSlider() As Integer
        Get
            Return wpValueAdvancedSlider
        End Get
        Set(ByVal value As Integer)
            wpValueAdvancedSlider = value
        End Set
    End Property

    Public Property ValueComplexSlider() As Integer
        Get
            Return wpValueComplexSlider
        End Get
        Set(ByVal value As Integer)
            wpValueComplexSlider = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only to callers; only fillDifQuestions writes the shortfalls.
    ''' </summary>
    Public ReadOnly Property DifBasicQuestions() As Integer
        Get
            Return wpDifBasicQuestions
        End Get
    End Property

    Public ReadOnly Property DifIntermediateQuestions() As Integer
        Get
            Return wpDifIntermediateQuestions
        End Get
    End Property

    Public ReadOnly Property DifAdvancedQuestions() As Integer
        Get
            Return wpDifAdvancedQuestions
        End Get
    End Property

    Public ReadOnly Property DifComplexQuestions() As Integer
        Get
            Return wpDifComplexQuestions
        End Get
    End Property

    ''' <summary>
    ''' Slider, need and shortfall fields are not set here and start at the Integer default of 0.
    ''' With IdTheme left Nothing, verify takes the subtheme path and reads IdSubtheme.Length, so a
    ''' caller must set one of the two arrays first.
    ''' </summary>
    Public Sub New()
        wpExamType = ""
        wpIdSubject = 0
        wpIdTheme = Nothing
        wpIdSubtheme = Nothing
        wpCountQuestions = 0
        wpHasQuestions = 0
        wpResults = 0
        wpNumBasicQuestions = 0
        wpNumIntermediateQuestions = 0
        wpNumAdvancedQuestions = 0
        wpNumComplexQuestions = 0
        wpProportionBasicQuestions = 0
        wpProportionIntermediateQuestions = 0
        wpProportionAdvancedQuestions = 0
        wpProportionComplexQuestions = 0
    End Sub
    ''' <summary>
    ''' Loads every question of the subject, keeps those whose theme id (or subtheme id when IdTheme
    ''' is Nothing) appears in the id array, tallies the kept ones per level, then flags Results = 1
    ''' if too few remain. The tallies accumulate across calls; verifyUserConfiguration zeroes them
    ''' before calling this.
    ''' </summary>
    Public Sub verify()
        Dim oQuestionsCol As New clsQuestionsCol
        Try
            ' When IdTheme is Nothing the subtheme ids decide, so IdSubtheme must be set then,
            ' since its Length is read without a check.
            If wpIdTheme Is Nothing Then
                Dim oQuestionsColVerifySubtheme As New clsQuestionsCol
                ' The comparison is exact: any ExamType other than "Interactive", including the
                ' empty default, uses the written-exam loader.
                If wpExamType = "Interactive" Then
                    oQuestionsCol.LoadFilter(wpIdSubject, 0, 0, True)
                Else
                    oQuestionsCol.LoadFilterForWrittenExam(wpIdSubject, 0, 0, False)
                End If
                ' A question is added once for each matching array entry, so a repeated id in
                ' wpIdSubtheme adds the same question twice and inflates both the count and the
                ' level tallies.
                For Each item As clsQuestion In oQuestionsCol
                    For CountSubtheme As Integer = 0 To wpIdSubtheme.Length - 1
                        If item.Subtheme.Id = wpIdSubtheme(CountSubtheme) Then
                            oQuestionsColVerifySubtheme.Add(item)
                        End If
                    Next
                Next
                ' The count covers kept questions of any level, even ones LevelSelection does not
                ' tally.
                wpHasQuestions = oQuestionsColVerifySubtheme.Count
                LevelSelection(oQuestionsColVerifySubtheme)
            Else
                Dim oQuestionsColVerifyTheme As New clsQuestionsCol
                If wpExamType = "Interactive" Then
                    oQuestionsCol.LoadFilter(wpIdSubject, 0, 0, True)
                Else
                    oQuestionsCol.LoadFilterForWrittenExam(wpIdSubject, 0, 0, False)
                End If
                ' Same repeated-id behaviour as the subtheme path, here against wpIdTheme.
                For Each item As clsQuestion In oQuestionsCol
                    For CountTheme As Integer = 0 To wpIdTheme.Length - 1
                        If item.Theme.Id = wpIdTheme(CountTheme) Then
                            oQuestionsColVerifyTheme.Add(item)
                        End If
                    Next
                Next
                wpHasQuestions = oQuestionsColVerifyTheme.Count
                LevelSelection(oQuestionsColVerifyTheme)
            End If
            ' Runs only after wpHasQuestions is set, because it compares that count with the
            ' requested total.
            QuestionVSmyQuestions()
        Catch ex As Exception
            ' Wraps any failure with the type name directly followed by "Verify: " and keeps the
            ' original as the inner exception.
            Throw New Exception(Me.GetType.ToString & "Verify: " & ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Adds one to the tally of each question's complexity level; a level outside the four cases
    ''' still counts in HasQuestions but in no tally. Example: 3 basic and 2 complex questions on
    ''' zeroed tallies give 3, 0, 0, 2.
    ''' </summary>
    Private Sub LevelSelection(ByVal prmQuestions As clsQuestionsCol)
        For Each item As clsQuestion In prmQuestions
            Select Case item.ComplexityLevel
                Case clsEnums.wgEnum_QuestionComplexityLevel.Basico
                    wpNumBasicQuestions = wpNumBasicQuestions + 1
                Case clsEnums.wgEnum_QuestionComplexityLevel.Intermedio
                    wpNumIntermediateQuestions = wpNumIntermediateQuestions + 1
                Case clsEnums.wgEnum_QuestionComplexityLevel.Avanzado
                    wpNumAdvancedQuestions = wpNumAdvancedQuestions + 1
                Case clsEnums.wgEnum_QuestionComplexityLevel.Complejo
                    wpNumComplexQuestions = wpNumComplexQuestions + 1
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Sets Results to 1 when fewer matching questions exist than requested, for example 8 found
    ''' for CountQuestions 10. When enough exist, Results keeps its previous value.
    ''' </summary>
    Private Sub QuestionVSmyQuestions()
        If wpHasQuestions < wpCountQuestions Then
            wpResults = 1
        End If
    End Sub

    ''' <summary>
    ''' Loads the proportions for prmLanguage from clsGeneralParameters, which also sets the
    ''' sliders. It turns them into needs plus one balancer step and returns True when every need
    ''' fits the tallies from verify; on False it also fills the shortfall fields. Example:
    ''' CountQuestions 10 at 0.7/0.1/0.1/0.1 gives needs 7, 1, 1, 1; with tallies 4, 3, 1, 5 basic
    ''' fails and DifBasicQuestions becomes 3.
    ''' </summary>
    Public Function verifyCustomized(ByRef prmLanguage As UInt32) As Boolean
        Try
            fillProportions("Customized", prmLanguage)
            fillNeedQuestions("Customized")
            If verifyNumNeedQuestions() = True Then
                Return True
            Else
                fillDifQuestions()
                Return False
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType.ToString & "verifyCustomized: " & ex.Message, ex)
        End Try
    End Function
    ''' <summary>
    ''' Caps each need at its tally and moves the excess to levels with spare questions, then
    ''' derives proportions and sliders from the adjusted needs. Needs must be filled before
    ''' proportions, because the proportions are computed from them. It relies on needs left by an
    ''' earlier call such as verifyCustomized and on tallies from verify, and returns True only if
    ''' every adjusted need now fits.
    ''' </summary>
    Public Function verifyBestOption(ByRef prmLanguage As UInt32) As Boolean
        Try
            fillNeedQuestions("theBestOption")
            fillProportions("theBestOption", prmLanguage)
            If verifyNumNeedQuestions() = True Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType.ToString & "theBestOption: " & ex.Message, ex)
        End Try
    End Function
    ''' <summary>
    ''' Recomputes the needs from the current proportions and resyncs the sliders. It then zeroes
    ''' the tallies so verify recounts them from scratch, since LevelSelection only adds, and
    ''' finally records shortfalls against the fresh tallies. The balancer step inside
    ''' fillNeedQuestions therefore runs against the tallies as they stood before the recount.
    ''' </summary>
    Public Sub verifyUserConfiguration()
        Try
            fillNeedQuestions("gameSlidersControls")
            fillSliderValues()
            ' Assigning Nothing to an Integer stores 0.
            wpNumBasicQuestions = Nothing
            wpNumIntermediateQuestions = Nothing
            wpNumAdvancedQuestions = Nothing
            wpNumComplexQuestions = Nothing
            verify()
            fillDifQuestions()
        Catch ex As Exception
            Throw New Exception(Me.GetType.ToString & "theBestOption: " & ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    ''' True only when no level needs more questions than its tally; the checks stop at the first
    ''' level that fails.
    ''' </summary>
    Private Function verifyNumNeedQuestions() As Boolean
        If wpNeedBasicQuestions > wpNumBasicQuestions Then
            Return False
        End If
        If wpNeedIntermediateQuestions > wpNumIntermediateQuestions Then
            Return False
        End If
        If wpNeedAdvancedQuestions > wpNumAdvancedQuestions Then
            Return False
        End If
        If wpNeedComplexQuestions > wpNumComplexQuestions Then
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Fills the four needs according to HowFill, then always runs one balancer step; an
    ''' unrecognized HowFill leaves the needs unchanged but still balances. The Single product is
    ''' converted to Integer by VB's implicit rounding to nearest with ties to even. Example:
    ''' CountQuestions 10 with every proportion 0.25 gives 2 per level (2.5 rounds down), a total of
    ''' 8, and balancer then adds one to the first level with room.
    ''' </summary>
    Private Sub fillNeedQuestions(ByVal HowFill As String)
        Dim Residue As Integer = 0
        Dim Steps As Integer = 0
        Dim Placed As Integer = 0
        Dim PreviousResidue As Integer = 0
        Try
            Select Case HowFill
                Case "Automatic"
                    wpNeedBasicQuestions = wpCountQuestions * wpProportionBasicQuestions
                    wpNeedIntermediateQuestions = wpCountQuestions * wpProportionIntermediateQuestions
                    wpNeedAdvancedQuestions = wpCountQuestions * wpProportionAdvancedQuestions
                    wpNeedComplexQuestions = wpCountQuestions * wpProportionComplexQuestions
                Case "Customized"
                    wpNeedBasicQuestions = wpCountQuestions * wpProportionBasicQuestions
                    wpNeedIntermediateQuestions = wpCountQuestions * wpProportionIntermediateQuestions
                    wpNeedAdvancedQuestions = wpCountQuestions * wpProportionAdvancedQuestions
                    wpNeedComplexQuestions = wpCountQuestions * wpProportionComplexQuestions
                Case "theBestOption"
                    ' theBestOption: cap each need at its tally and pool the excess in Residue.
                    If wpNeedBasicQuestions > wpNumBasicQuestions Then
                        Residue = wpNeedBasicQuestions - wpNumBasicQuestions
                        wpNeedBasicQuestions = wpNumBasicQuestions
                    End If
                    If wpNeedIntermediateQuestions > wpNumIntermediateQuestions Then
                        Residue = Residue + (wpNeedIntermediateQuestions - wpNumIntermediateQuestions)
                        wpNeedIntermediateQuestions = wpNumIntermediateQuestions
                    End If
                    If wpNeedAdvancedQuestions > wpNumAdvancedQuestions Then
                        Residue = Residue + (wpNeedAdvancedQuestions - wpNumAdvancedQuestions)
                        wpNeedAdvancedQuestions = wpNumAdvancedQuestions
                    End If
                    If wpNeedComplexQuestions > wpNumComplexQuestions Then
                        Residue = Residue + (wpNeedComplexQuestions - wpNumComplexQuestions)
                        wpNeedComplexQuestions = wpNumComplexQuestions
                    End If
                    ' Places the pool in rounds: each round gives up to 3 to basic, 2 to
                    ' intermediate and 1 each to advanced and complex, and only to levels that
                    ' still have spare questions. Example: needs 7, 1, 1, 1 with tallies 4, 3, 1,
                    ' 5 cap basic to 4 (Residue 3), and the first round adds 2 to intermediate and
                    ' 1 to complex, giving 4, 3, 1, 2.
                    While Residue > 0
                        Steps = 0 'Verificador si el ciclo no creció.
                        PreviousResidue = Residue
                        While (wpNeedBasicQuestions < wpNumBasicQuestions And Placed < Residue And Steps < 3)
                            wpNeedBasicQuestions = wpNeedBasicQuestions + 1
                            Placed = Placed + 1
                            Steps = Steps + 1
                        End While
                        ' Subtracting and then resetting Placed before each level lets the next
                        ' loop's Placed < Residue limit see only what is still unplaced.
                        Residue = Residue - Placed
                        Steps = 0
                        Placed = 0
                        While (wpNeedIntermediateQuestions < wpNumIntermediateQuestions And Placed < Residue And Steps < 2)
                            wpNeedIntermediateQuestions = wpNeedIntermediateQuestions + 1
                            Placed = Placed + 1
                            Steps = Steps + 1
                        End While
                        Residue = Residue - Placed
                        Steps = 0
                        Placed = 0
                        While (wpNeedAdvancedQuestions < wpNumAdvancedQuestions And Placed < Residue And Steps < 1)
                            wpNeedAdvancedQuestions = wpNeedAdvancedQuestions + 1
                            Placed = Placed + 1
                            Steps = Steps + 1
                        End While
                        Residue = Residue - Placed
                        Steps = 0
                        Placed = 0
                        While (wpNeedComplexQuestions < wpNumComplexQuestions And Placed < Residue And Steps < 1)
                            wpNeedComplexQuestions = wpNeedComplexQuestions + 1
                            Placed = Placed + 1
                            Steps = Steps + 1
                        End While
                        Residue = Residue - Placed
                        Placed = 0
                        ' No level took anything this round, so another round would loop forever;
                        ' any remainder stays unplaced and the total falls short.
                        If Residue = PreviousResidue Then
                            Exit While
                        End If
                    End While
                ' Same formula as Customized, reading the proportions through the properties,
                ' which return the same fields.
                Case "gameSlidersControls"
                    wpNeedBasicQuestions = wpCountQuestions * ProportionBasicQuestions
                    wpNeedIntermediateQuestions = wpCountQuestions * ProportionIntermediateQuestions
                    wpNeedAdvancedQuestions = wpCountQuestions * ProportionAdvancedQuestions
                    wpNeedComplexQuestions = wpCountQuestions * ProportionComplexQuestions
            End Select
            ' Runs after every mode, so even theBestOption ends with one balancing step.
            balancer()
        Catch ex As Exception
            ' Failures here are reported under the label "balancer".
            Throw New Exception(Me.GetType.ToString & "balancer: " & ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Sets the four proportions by HowFill, then rewrites the slider values from them, so sliders
    ''' and proportions stay in step. For theBestOption each need is divided by CountQuestions, for
    ''' example need 4 of 10 gives 0.4. For gameSlidersControls, "/" gives a fractional result, so
    ''' slider 35 gives 0.35.
    ''' </summary>
    Private Sub fillProportions(ByVal HowFill As String, ByRef prmLanguage As UInt32)
        Select Case HowFill
            ' Fixed split: 70% basic and 10% for each other level.
            Case "Automatic"
                wpProportionBasicQuestions = 0.7
                wpProportionIntermediateQuestions = 0.1
                wpProportionAdvancedQuestions = 0.1
                wpProportionComplexQuestions = 0.1
            Case "Customized"
                ' The only place prmLanguage is used in this method: it selects which general
                ' parameters supply the proportions.
                Dim oCustomizedProportions As New clsGeneralParameters
                oCustomizedProportions.Load(prmLanguage)
                wpProportionBasicQuestions = oCustomizedProportions.ProportionBasicQuestions
                wpProportionIntermediateQuestions = oCustomizedProportions.ProportionIntermediateQuestions
                wpProportionAdvancedQuestions = oCustomizedProportions.ProportionAdvancedQuestions
                wpProportionComplexQuestions = oCustomizedProportions.ProportionComplexQuestions
            Case "theBestOption"
                wpProportionBasicQuestions = wpNeedBasicQuestions / wpCountQuestions
                wpProportionIntermediateQuestions = wpNeedIntermediateQuestions / wpCountQuestions
                wpProportionAdvancedQuestions = wpNeedAdvancedQuestions / wpCountQuestions
                wpProportionComplexQuestions = wpNeedComplexQuestions / wpCountQuestions
            Case "gameSlidersControls"
                wpProportionBasicQuestions = ValueBasicSlider / 100
                wpProportionIntermediateQuestions = ValueIntermediateSlider / 100
                wpProportionAdvancedQuestions = ValueAdvancedSlider / 100
                wpProportionComplexQuestions = ValueComplexSlider / 100
        End Select
        fillSliderValues()
    End Sub
    ''' <summary>
    ''' Converts each proportion to a whole percentage by multiplying by 100 and rounding to
    ''' Integer, so 0.4 gives 40; proportions that do not add to 1 give sliders that do not add to
    ''' 100.
    ''' </summary>
    Private Sub fillSliderValues()
        wpValueBasicSlider = ProportionBasicQuestions * 100
        wpValueIntermediateSlider = ProportionIntermediateQuestions * 100
        wpValueAdvancedSlider = ProportionAdvancedQuestions * 100
        wpValueComplexSlider = ProportionComplexQuestions * 100
    End Sub
    ''' <summary>
    ''' Shortfall per level is need minus tally when positive, otherwise 0: need 7 against 4
    ''' available gives 3, need 2 against 5 gives 0.
    ''' </summary>
    Private Sub fillDifQuestions()

        If wpNeedBasicQuestions > wpNumBasicQuestions Then
            wpDifBasicQuestions = wpNeedBasicQuestions - wpNumBasicQuestions
        Else
            wpDifBasicQuestions = 0
        End If

        If wpNeedIntermediateQuestions > wpNumIntermediateQuestions Then
            wpDifIntermediateQuestions = wpNeedIntermediateQuestions - wpNumIntermediateQuestions
        Else
            wpDifIntermediateQuestions = 0
        End If

        If wpNeedAdvancedQuestions > wpNumAdvancedQuestions Then
            wpDifAdvancedQuestions = wpNeedAdvancedQuestions - wpNumAdvancedQuestions
        Else
            wpDifAdvancedQuestions = 0
        End If

        If wpNeedComplexQuestions > wpNumComplexQuestions Then
            wpDifComplexQuestions = wpNeedComplexQuestions - wpNumComplexQuestions
        Else
            wpDifComplexQuestions = 0
        End If

    End Sub
    ''' <summary>
    ''' Called after the slider named by whatControl has changed. It gives the whole difference to
    ''' the first other slider, in a fixed rotation per control, whose new value stays within 0 to
    ''' 100, then rebuilds proportions, needs and shortfalls and sets Results. If no slider can take
    ''' the difference, none changes and the sum stays off 100. An unrecognized whatControl skips
    ''' the adjustment but still recomputes everything.
    ''' </summary>
    Public Sub gameSlidersControls(ByVal whatControl As String, ByRef prmLanguage As UInt32)
        Dim SliderDif As Integer = 0
        Try
            ' Positive when the sliders now sum below 100, negative when above. Example: from 70,
            ' 10, 10, 10 with basic moved to 50, SliderDif is 20 and intermediate becomes 30.
            SliderDif = 100 - (wpValueBasicSlider + wpValueIntermediateSlider + wpValueAdvancedSlider + wpValueComplexSlider)
            Select Case whatControl
                Case "BasicSlider"
                    ' Each test means the new value is at least 0 and at most 100. Moving basic
                    ' from 70 to 90 gives SliderDif -20, which would drive each other slider to
                    ' -10, so none changes and the sum stays at 120.
                    If ((wpValueIntermediateSlider + SliderDif > 0 Or wpValueIntermediateSlider + SliderDif = 0) And (wpValueIntermediateSlider + SliderDif < 100 Or (wpValueIntermediateSlider + SliderDif = 100))) Then
                        wpValueIntermediateSlider = wpValueIntermediateSlider + SliderDif
                    Else
                        If ((wpValueAdvancedSlider + SliderDif > 0 Or wpValueAdvancedSlider + SliderDif = 0) And (wpValueAdvancedSlider + SliderDif < 100 Or wpValueAdvancedSlider + SliderDif = 100)) Then
                            wpValueAdvancedSlider = wpValueAdvancedSlider + SliderDif
                        Else
                            If ((wpValueComplexSlider + SliderDif > 0 Or wpValueComplexSlider + SliderDif = 0) And (wpValueComplexSlider + SliderDif < 100 Or wpValueComplexSlider + SliderDif = 100)) Then
                                wpValueComplexSlider = wpValueComplexSlider + SliderDif
                            End If
                        End If
                    End If
                ' Rotation for this control: advanced, then complex, then basic.
                Case "IntermediateSlider"
                    If ((wpValueAdvancedSlider + SliderDif > 0 Or wpValueAdvancedSlider + SliderDif = 0) And (wpValueAdvancedSlider + SliderDif < 100 Or wpValueAdvancedSlider + SliderDif = 100)) Then
                        wpValueAdvancedSlider = wpValueAdvancedSlider + SliderDif
                    Else
                        If ((wpValueComplexSlider + SliderDif > 0 Or wpValueComplexSlider + SliderDif = 0) And (wpValueComplexSlider + SliderDif < 100 Or wpValueComplexSlider + SliderDif = 100)) Then
                            wpValueComplexSlider = wpValueComplexSlider + SliderDif
                        Else
                            If ((wpValueBasicSlider + SliderDif > 0 Or wpValueBasicSlider + SliderDif = 0) And (wpValueBasicSlider + SliderDif < 100 Or wpValueBasicSlider + SliderDif = 100)) Then
                                wpValueBasicSlider = wpValueBasicSlider + SliderDif
                            End If
                        End If
                    End If
                ' Rotation for this control: complex, then basic, then intermediate.
                Case "AdvancedSlider"
                    If ((wpValueComplexSlider + SliderDif > 0 Or wpValueComplexSlider + SliderDif = 0) And (wpValueComplexSlider + SliderDif < 100 Or wpValueComplexSlider + SliderDif = 100)) Then
                        wpValueComplexSlider = wpValueComplexSlider + SliderDif
                    Else
                        If ((wpValueBasicSlider + SliderDif > 0 Or wpValueBasicSlider + SliderDif = 0) And (wpValueBasicSlider + SliderDif < 100 Or wpValueBasicSlider + SliderDif = 100)) Then
                            wpValueBasicSlider = wpValueBasicSlider + SliderDif
                        Else
                            If ((wpValueIntermediateSlider + SliderDif > 0 Or wpValueIntermediateSlider + SliderDif = 0) And (wpValueIntermediateSlider + SliderDif < 100 Or wpValueIntermediateSlider + SliderDif = 100)) Then
                                wpValueIntermediateSlider = wpValueIntermediateSlider + SliderDif
                            End If
                        End If
                    End If
                ' Rotation for this control: basic, then intermediate, then advanced.
                Case "ComplexSlider"
                    If ((wpValueBasicSlider + SliderDif > 0 Or wpValueBasicSlider + SliderDif = 0) And (wpValueBasicSlider + SliderDif < 100 Or wpValueBasicSlider + SliderDif = 100)) Then
                        wpValueBasicSlider = wpValueBasicSlider + SliderDif
                    Else
                        If ((wpValueIntermediateSlider + SliderDif > 0 Or wpValueIntermediateSlider + SliderDif = 0) And (wpValueIntermediateSlider + SliderDif < 100 Or wpValueIntermediateSlider + SliderDif = 100)) Then
                            wpValueIntermediateSlider = wpValueIntermediateSlider + SliderDif
                        Else
                            If ((wpValueAdvancedSlider + SliderDif > 0 Or wpValueAdvancedSlider + SliderDif = 0) And (wpValueAdvancedSlider + SliderDif < 100 Or wpValueAdvancedSlider + SliderDif = 100)) Then
                                wpValueAdvancedSlider = wpValueAdvancedSlider + SliderDif
                            End If
                        End If
                    End If
            End Select
            ' Proportions are rebuilt from the adjusted sliders, and fillProportions then rewrites
            ' the sliders from those proportions.
            fillProportions("gameSlidersControls", prmLanguage)
            ' This already includes one balancer step; the extra call below can move one more
            ' unit, and the shortfalls are not recomputed after it.
            fillNeedQuestions("gameSlidersControls")
            fillDifQuestions()
            balancer()
            ' Final verdict: Results becomes 2 if any need exceeds its tally and 0 otherwise,
            ' replacing whatever balancer set.
            balancerOverFlow()
        Catch ex As Exception
            Throw New Exception(Me.GetType.ToString & "gameSlidersControls: " & ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Moves the needs toward a total of CountQuestions by at most one question per call. When the
    ''' total is short it adds one to the first level, in order basic, intermediate, advanced,
    ''' complex, whose need plus one still fits its tally; when over it removes one from the first
    ''' level whose need is at least 1. If no level qualifies, Results becomes 2. Example: needs 3,
    ''' 2, 2, 2 for CountQuestions 10 with 5 basic available become 4, 2, 2, 2.
    ''' </summary>
    Private Sub balancer()
        Dim Residue As Integer = 0
        Dim Moved As Integer = 0
        Dim TotalNeed As Integer = 0
        Try
            TotalNeed = wpNeedBasicQuestions + wpNeedIntermediateQuestions + wpNeedAdvancedQuestions + wpNeedComplexQuestions
            ' Nothing to change when the total already matches, and Results keeps its value.
            If TotalNeed = wpCountQuestions Then
                Exit Sub
            End If
            'Cuando tiene menos de las que se necesita
            If TotalNeed < wpCountQuestions Then
                Residue = wpCountQuestions - TotalNeed
                Moved = 0
                If (wpNeedBasicQuestions + 1 < wpNumBasicQuestions Or wpNeedBasicQuestions + 1 = wpNumBasicQuestions) And Moved < Residue Then
                    Moved = Moved + 1
                    wpNeedBasicQuestions = wpNeedBasicQuestions + 1
                Else
                    Residue = Residue - Moved
                    Moved = 0
                    If Residue = 0 Then
                        Exit Sub
                    End If
                    If (wpNeedIntermediateQuestions + 1 < wpNumIntermediateQuestions Or wpNeedIntermediateQuestions + 1 = wpNumIntermediateQuestions) And Moved < Residue Then
                        Moved = Moved + 1
                        wpNeedIntermediateQuestions = wpNeedIntermediateQuestions + 1
                    Else
                        Residue = Residue - Moved
                        Moved = 0
                        If Residue = 0 Then
                            Exit Sub
                        End If
                        If (wpNeedAdvancedQuestions + 1 < wpNumAdvancedQuestions Or wpNeedAdvancedQuestions + 1 = wpNumAdvancedQuestions) And Moved < Residue Then
                            Moved = Moved + 1
                            wpNeedAdvancedQuestions = wpNeedAdvancedQuestions + 1
                        Else
                            Residue = Residue - Moved
                            Moved = 0
                            If Residue = 0 Then
                                Exit Sub
                            End If
                            If (wpNeedComplexQuestions + 1 < wpNumComplexQuestions Or wpNeedComplexQuestions + 1 = wpNumComplexQuestions) And Moved < Residue Then
                                Moved = Moved + 1
                                wpNeedComplexQuestions = wpNeedComplexQuestions + 1
                            Else
                                ' Raising any level by one would exceed its tally, so the total
                                ' cannot be raised.
                                wpResults = 2
                            End If
                        End If
                    End If
                End If
            Else
                'Cuando tiene más de las que se necesita
                Residue = TotalNeed - wpCountQuestions
                ' Removing one must leave the need at 0 or above.
                If (wpNeedBasicQuestions - 1 > 0 Or wpNeedBasicQuestions - 1 = 0) And Moved < Residue Then
                    Moved = Moved + 1
                    wpNeedBasicQuestions = wpNeedBasicQuestions - 1
                Else
                    Residue = Residue - Moved
                    Moved = 0
                    If Residue = 0 Then
                        Exit Sub
                    End If
                    If (wpNeedIntermediateQuestions - 1 > 0 Or wpNeedIntermediateQuestions - 1 = 0) And Moved < Residue Then
                        Moved = Moved + 1
                        wpNeedIntermediateQuestions = wpNeedIntermediateQuestions - 1
                    Else
                        Residue = Residue - Moved
                        Moved = 0
                        If Residue = 0 Then
                            Exit Sub
                        End If
                        If (wpNeedAdvancedQuestions - 1 > 0 Or wpNeedAdvancedQuestions - 1 = 0) And Moved < Residue Then
                            Moved = Moved + 1
                            wpNeedAdvancedQuestions = wpNeedAdvancedQuestions - 1
                        Else
                            Residue = Residue - Moved
                            Moved = 0
                            If Residue = 0 Then
                                Exit Sub
                            End If
                            If (wpNeedComplexQuestions - 1 > 0 Or wpNeedComplexQuestions - 1 = 0) And Moved < Residue Then
                                Moved = Moved + 1
                                wpNeedComplexQuestions = wpNeedComplexQuestions - 1
                            Else
                                wpResults = 2
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType.ToString & "Balancer: " & ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Checks basic, intermediate, advanced and complex in turn and sets Results to 2 at the first
    ''' need above its tally, or to 0 only when all four fit. Unlike QuestionVSmyQuestions, it
    ''' always overwrites Results.
    ''' </summary>
    Private Sub balancerOverFlow()
        Try
            If wpNeedBasicQuestions > wpNumBasicQuestions Then
                wpResults = 2
            Else
                If wpNeedIntermediateQuestions > wpNumIntermediateQuestions Then
                    wpResults = 2
                Else
                    If wpNeedAdvancedQuestions > wpNumAdvancedQuestions Then
                        wpResults = 2
                    Else
                        If wpNeedComplexQuestions > wpNumComplexQuestions Then
                            wpResults = 2
                        Else
                            wpResults = 0
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType.ToString & "balancerOverFlow: " & ex.Message, ex)
        End Try
    End Sub
End Class
