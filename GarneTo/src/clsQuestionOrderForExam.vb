''' <summary>
''' Builds the presentation order: questions are sorted by QuestionFormatType, grouped into one
''' section per format type, and the sections are emitted in the slot order held in aryRandomOrder.
''' </summary>
Public Class clsQuestionOrderForExam
#Region " Propiedades a mostrar sin importar la logica de programacion "
    Private wpQuestionsCol As clsQuestionsCol
    Private wpSectionOrder As System.Collections.Specialized.StringCollection
    Private wpSectionRandomOrder As Boolean
    Public Property QuestionsCol() As clsQuestionsCol
        Get
            Return wpQuestionsCol
        End Get
        Set(ByVal value As clsQuestionsCol)
            wpQuestionsCol = value
        End Set
    End Property
    Public Property SectionOrder() As System.Collections.Specialized.StringCollection
        Get
            Return wpSectionOrder
        End Get
        Set(ByVal value As System.Collections.Specialized.StringCollection)
            wpSectionOrder = value
        End Set
    End Property
    Public Property SectionRandomOrder() As Boolean
        Get
            Return wpSectionRandomOrder
        End Get
        Set(ByVal value As Boolean)
            wpSectionRandomOrder = value
        End Set
    End Property
#End Region
#Region " Constructor"
    Public Sub New()
        wpQuestionsCol = New clsQuestionsCol
        wpSectionOrder = New System.Collections.Specialized.StringCollection
        wpSectionRandomOrder = False
    End Sub
#End Region
#Region " Order Questions"
    ''' <summary>
    ''' Row = format type 0 to 14; column 0 = first index and column 1 = last index of that type in
    ''' the sorted list; -1 means the type has no questions.
    ''' </summary>
    Dim arySeccion(14, 1) As Integer
    ''' <summary>
    ''' Slots 1 to 14 hold the format type shown in that position; slot 0 is never read.
    ''' </summary>
    Dim aryRandomOrder(14) As Integer
    Dim wpListQuestion As IEnumerable
    ''' <summary>
    ''' Errors from every step are swallowed here, and QuestionsCol is only replaced in the last
    ''' step, so after a failure it keeps its input order.
    ''' </summary>
    Public Sub OrderQuestion()
        Try
            'Ordenar la Coleccion de Preguntas por el Formato de la Pregunta
            wpListQuestion = From Q In wpQuestionsCol Order By Q.QuestionFormatType

            'Preparar Array donde se Guardan los Indices donde empieza y donde termina cada Seccion por TIPO de Pregunta
            Call fillSeccionArray()

            'Preparar Array con la Posicion Randomizada de las Secciones de Preguntas
            If wpSectionRandomOrder Then
                Call fillSeccionRandomOrder()
            Else
                Call fillSeccionDefaultOrder()
            End If

            'Preparar el ORDEN Final de las Preguntas
            Call fillOrderCol()

        Catch ex As Exception

        End Try
    End Sub
    'Preparar Array donde se Guardan los Indices donde empieza y donde termina cada Seccion por TIPO de Pregunta
    Private Sub fillSeccionArray()

        Dim indexSeccion As Integer = 0
        Dim Questionindex As Integer = 0

        Try
            'Limpiar ARRAY
            Call cleanArrays()
            ' Relies on the list being sorted so each type's questions are contiguous; a type
            ' outside 0 to 14 throws and is wrapped below.
            For Each Q As clsQuestion In wpListQuestion

                If Questionindex = 0 Then
                    indexSeccion = Q.QuestionFormatType
                    ' Sorted types 1,1,3 give arySeccion(1) = (0,1) and arySeccion(3) = (2,2).
                    arySeccion(indexSeccion, 0) = Questionindex
                Else
                    If Q.QuestionFormatType = indexSeccion Then
                        'Es el mismo Tipo de Pregunta, seguir con el siguiente Registro . . . .
                    Else
                        'Se completo una Seccion por Tipo de Pregunta, se debe Cerrar . . . ] 

                        arySeccion(indexSeccion, 1) = Questionindex - 1
                        'Abrir otra Seccion para el siguiente Tipo de Pregunta en la lista
                        indexSeccion = Q.QuestionFormatType
                        arySeccion(indexSeccion, 0) = Questionindex

                    End If
                End If
                Questionindex = Questionindex + 1
            Next

            ' With an empty list this writes -1 into arySeccion(0,1); its start stays -1, so
            ' nothing is emitted.
            arySeccion(indexSeccion, 1) = Questionindex - 1

        Catch ex As Exception
            Throw New Exception("Error: Al momento preparar las Secciones por Tipo de Preguntas . ")
        End Try

    End Sub
    'Preparar Array con la Posicion Randomizada de las Secciones de Preguntas
    Private Sub fillSeccionRandomOrder()
        Dim sectionRandom As Integer = 0
        Dim i As Integer = 0
        Dim notPlaced As Boolean = True
        Try
            Randomize()
            For i = 1 To 14
                Dim collisions As Integer = 0
                Dim slot As Integer = 0
                Do
                    ' Rnd() is in [0,1), so this spans 0.4 to just under 14.4 and rounds to 0 to
                    ' 14; for example, 0.5 gives 7.4, which becomes 7.
                    sectionRandom = (Rnd() + 0.1) * 14 - 1
                    For slot = 1 To 14
                        ' Unfilled slots hold 0, so a draw of 0 always counts as taken.
                        If sectionRandom = aryRandomOrder(slot) Then
                            collisions = collisions + 1
                            Exit For
                        End If
                    Next
                Loop While collisions > 0 And collisions < 14

                ' After 14 colliding draws, the smallest type from 1 to 14 not yet placed is used
                ' instead.
                If collisions = 0 Then
                    aryRandomOrder(i) = sectionRandom
                Else
                    Dim number As Integer = 0
                    Dim numberLoop As Integer = 0
                    For number = 1 To 14
                        For numberLoop = 1 To 14
                            If number = aryRandomOrder(numberLoop) Then
                                notPlaced = False
                                Exit For
                            End If
                        Next
                        If notPlaced = True Then
                            aryRandomOrder(i) = number
                            Exit For
                        End If
                        notPlaced = True
                    Next
                End If
            Next
        Catch ex As Exception
            Throw New Exception("Error: Al prepara la Posicion Randomizada de las Secciones de Preguntas . ")
        End Try
    End Sub
    'Preparar el Array con el Orden Default de las Secciones
    Private Sub fillSeccionDefaultOrder()
        Dim aryIndex As Integer = 0
        Dim aryLimit As Integer = 12
        For aryIndex = 0 To aryLimit - 1
            ' Each string is converted to Integer; at least 12 numeric entries are required, and
            ' slots 13 and 14 stay 0, as cleanArrays left them.
            aryRandomOrder(aryIndex + 1) = wpSectionOrder(aryIndex)
        Next
    End Sub
    'Limpiar el ARRAY
    Private Sub cleanArrays()
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim limit As Integer = 1
        Dim limit2 As Integer = 14
        For i = 0 To limit2
            For j = 0 To limit
                arySeccion(i, j) = -1
            Next
        Next
        ReDim aryRandomOrder(limit2)
    End Sub
    'Preparar el Orden Final de las Preguntas
    Private Sub fillOrderCol()
        Dim SectionIndex As Integer
        Dim colQuestion As New clsQuestionsCol
        Dim FirstIndexSection As Integer = 0
        Dim LastIndexSection As Integer = 0
        Dim QuestionIndex As Integer = 0
        Dim Question As clsQuestion
        'ordenando los Question x Orden de Seccion
        Try
            For SectionIndex = 1 To 14
                FirstIndexSection = arySeccion(aryRandomOrder(SectionIndex), 0)
                LastIndexSection = arySeccion(aryRandomOrder(SectionIndex), 1)
                QuestionIndex = FirstIndexSection
                ' A start of -1 marks a format type with no questions, so the slot is skipped.
                If QuestionIndex = -1 Then
                Else
                    For QuestionIndex = FirstIndexSection To LastIndexSection
                        ' Indexing re-runs the sorted query; because the ordering is stable,
                        ' indices match arySeccion. A type placed in two slots is added twice.
                        Question = wpListQuestion(QuestionIndex)
                        colQuestion.Add(Question)
                    Next
                End If
            Next
            wpQuestionsCol = colQuestion
        Catch ex As Exception
            Throw New Exception("Error: Al asignar el Orden de las Secciones . ")
        End Try
    End Sub
#End Region
End Class
