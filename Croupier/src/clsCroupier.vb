Imports System.Data
Imports System.Data.OleDb
Imports System.Globalization

''' <summary>
''' Builds one exam's list of question ids from the bank. Call order: set the properties, then
''' Inicializa or Inicializa2 to load the candidates, then GeneraExams. CambiaPregunta is only for
''' use after GeneraExams. Each pick is flagged in waPreguntasDisponibles, so no array entry is
''' drawn twice within one load.
''' </summary>
Public Class clsCroupier

#Region " Atributos de la clase "

    Private wpIDMateria As Int32            ' Identifica la materia de la que se quieren hacer los exámenes
    Private wpIdTema As String              ' Identifica un tema o grupo de temas específico (arreglo) de los que se quieren hacer exámenes
    Private wpIdSubTema As String           ' Identifica un subtema o grupo de subtemas (arreglo) de los que se quieren hacer examenes
    Private wpNumExamenes As Int32          ' Identifica el número de exámenes que se quieren generar
    Private wpNumPreguntas As Int32         ' Identifica el número de preguntas que se quiere en cada examen
    Private wpMetodo As Byte                ' Indica el método que se usará para generar los exámenes, dependiendo el equipo    
    Private wpConnectionString As String    ' Indentifica la cadena de conexión con la Base de Datos
    Private wpResultado As String           ' Resultado del proceso de generación de exámenes
    Private wpNumPreguntasBasicas As Int32  ' Numero de preguntas basicas para generar el examen
    Private wpNumPreguntasIntermedias As Int32  ' Numero de preguntas intermedias para generar el examen
    Private wpNumPreguntasAvanzadas As Int32    ' Numero de preguntas avanzadas para generar el examen
    Private wpNumPreguntasComplejas As Int32    ' Numero de preguntas complejas para generar el examen
    Private wpIdFormatoPregunta As String       ' Formato de las preguntas que se desea sean incluidas en los examenes, comma delimited
    Private wpNumError As Int32                 ' Numero de error generado (en su caso) por la instancia que se este usando del componente.

#End Region

#Region " Propiedades y Metodos Publicos "

    ' Estructura para Manejo de Preguntas
    Public Structure sPreguntas

        ' Identificador del Examen al que Pertenece la Pregunta.
        Public Examen As Int32
        ' Identificador de la Pregunta
        Public idQuestion As Int32
        ' Nivel de complejidad de la pregunta
        ' 1 = Basico
        ' 2 = Intermedio
        ' 3 = Avanzado
        ' 4 = Complejo
        Public ComplexityLevel As Byte
        ' Indica si la inclusión de la pregunta es obligatoria
        Public ObligatedInclusion As Boolean
        ' Establece si la pregunta ya fue Incluida en el Examen
        Public AllReadyUsedInExam As Boolean

    End Structure

    ' Arreglo con las preguntas disponibles

    Private waPreguntasDisponibles() As sPreguntas
    ' Arreglo con el resultado del proceso de generación de exámenes

    Private waExamenPreguntas() As sPreguntas

    ' Total de Preguntas disponibles en las Categorias
    ' y distribución de complejidad seleccionadas
    Private wpTotalPreguntasDisponibles As Int32
    ' Apuntador al Arreglo de Resultados
    Private wpIndiceResultado As Int32

    Public Property IdMateria() As Int32
        Get
            Return wpIDMateria
        End Get
        Set(ByVal Value As Int32)
            wpIDMateria = Value
        End Set
    End Property

    Public Property Idtema() As String
        Get
            Return wpIdTema
        End Get
        Set(ByVal Value As String)
            wpIdTema = Value
        End Set
    End Property

    Public Property IdSubTema() As String
        Get
            Return wpIdSubTema
        End Get
        Set(ByVal Value As String)
            wpIdSubTema = Value
        End Set
    End Property

    Public Property NumExamenes() As Int32
        Get
            Return wpNumExamenes
        End Get
        Set(ByVal Value As Int32)
            wpNumExamenes = Value
        End Set
    End Property

    Public Property NumPreguntas() As Int32
        Get
            Return wpNumPreguntas
        End Get
        Set(ByVal Value As Int32)
            wpNumPreguntas = Value
        End Set
    End Property

    Public Property NumPreguntasBasicas() As Int32
        Get
            Return wpNumPreguntasBasicas
        End Get
        Set(ByVal Value As Int32)
            wpNumPreguntasBasicas = Value
        End Set
    End Property

    Public Property NumPreguntasIntermedias() As Int32
        Get
            Return wpNumPreguntasIntermedias
        End Get
        Set(ByVal Value As Int32)
            wpNumPreguntasIntermedias = Value
        End Set
    End Property

    Public Property NumPreguntasAvanzadas() As Int32
        Get
            Return wpNumPreguntasAvanzadas
        End Get
        Set(ByVal Value As Int32)
            wpNumPreguntasAvanzadas = Value
        End Set
    End Property

    Public Property NumPreguntasComplejas() As Int32
        Get
            Return wpNumPreguntasComplejas
        End Get
        Set(ByVal Value As Int32)
            wpNumPreguntasComplejas = Value
        End Set
    End Property

    Public Property IdFormatoPregunta() As String
        Get
            Return wpIdFormatoPregunta
        End Get
        Set(ByVal Value As String)
            wpIdFormatoPregunta = Value
        End Set
    End Property

    Public Property Metodo() As Byte
        Get
            Return wpMetodo
        End Get
        Set(ByVal Value As Byte)
            ' Any value other than 1 or 2 is ignored and the previous method is kept. The default
            ' 0 makes the load methods throw.
            If Value = 1 Or Value = 2 Then
                wpMetodo = Value
            End If
        End Set
    End Property

    Public Property ConnectionString() As String
        Get
            Return wpConnectionString
        End Get
        Set(ByVal Value As String)
            wpConnectionString = Value
        End Set
    End Property

    ReadOnly Property Resultado() As String
        Get
            Return wpResultado
        End Get
    End Property

    ReadOnly Property NumError() As Int32
        Get
            Return wpNumError
        End Get
    End Property

    ' ************************************************************************************
    '                           Inicializa
    ' ************************************************************************************
    Public Sub Inicializa()

        ' Declara Variables
        Dim lpComando As OleDbCommand
        Dim lpConexion As OleDbConnection
        Dim lpLector As OleDbDataReader
        Dim lpSQL As String

        ' Totalizador de preguntas disponibles
        wpTotalPreguntasDisponibles = 0
        ReDim waPreguntasDisponibles(-1)

        ' Valida los datos a trabajar

        If wpConnectionString = "" Then
            ' These checks run before the query is built, so a bad setup throws before any
            ' connection is opened.
            Throw New ApplicationException("The Connection String is Incorrect")
        End If

        If wpIDMateria = 0 Then
            Throw New ApplicationException("The Subject is Incorrect")
        End If

        ' En la última condición se excluyen las preguntas que se encuentran en la
        ' Tabla de Reactivos TBLREADING_QUESTION

        If wpIdSubTema = "" Then
            ' Si el subtema no esta informado usa el idTema

            If wpIdTema = "" Then
                Throw New ApplicationException("The Theme/Subtheme is Incorrect")
            End If

            ' An unset IdSubTema is Nothing, which VB compares equal to "", so selection falls
            ' back to theme. Both queries skip out-of-use questions and any question listed in
            ' tblReading_Question. DamePregunta's range search depends on the ORDER BY on
            ' ComplexityLevel.
            lpSQL = " SELECT " _
                        & "  Q.[idQuestion]  ," _
                        & "        Q.[ComplexityLevel]  ," _
                        & "        Q.[ObligatedInclusion]  " _
                    & "FROM       tblQuestion As Q  " _
                    & "WHERE    Q.[OutOfUse] = 0  " _
                    & "AND      Q.[IdTheme] IN (" + NormalizaLista(wpIdTema) + ")  " _
                    & "AND      Q.[QuestionFormatType] IN (" + NormalizaLista(wpIdFormatoPregunta) + ")  " _
                    & "AND      Q.[idQuestion] NOT IN (SELECT DISTINCT RQ.[idQuestion] FROM tblReading_Question As RQ)  " _
                    & "ORDER BY Q.[ComplexityLevel]"

        Else
            lpSQL = " SELECT " _
                        & "  Q.[idQuestion]  ," _
                        & "        Q.[ComplexityLevel]  ," _
                        & "        Q.[ObligatedInclusion]  " _
                   & "FROM       tblQuestion As Q   " _
                   & "WHERE    Q.[OutOfUse] = 0  " _
                   & "AND      Q.[IdSubTheme] IN (" + NormalizaLista(wpIdSubTema) + ")  " _
                   & "AND      Q.[QuestionFormatType] IN (" + NormalizaLista(wpIdFormatoPregunta) + ")  " _
                   & "AND      Q.[idQuestion] NOT IN (SELECT DISTINCT RQ.[idQuestion] FROM tblReading_Question As RQ)  " _
                   & "ORDER BY Q.[ComplexityLevel] "

        End If

        Select Case wpMetodo
            Case 1
                ' Method 1 needs the level counts to add up to NumPreguntas, e.g. 10 = 4 + 3 + 2 +
                ' 1.
                If wpNumPreguntas <> wpNumPreguntasBasicas + wpNumPreguntasIntermedias + wpNumPreguntasAvanzadas + wpNumPreguntasComplejas Then
                    Throw New ApplicationException("The question distribution is not equivalent to the number of questions for the exam")
                End If
            Case 2
                ' OK
            Case Else
                Throw New ApplicationException("No such Method for Exam Generation")
        End Select

        ' Conectar y procesar los datos
        lpConexion = New OleDbConnection

        lpConexion.ConnectionString = wpConnectionString
        lpConexion.Open()

        lpComando = New OleDbCommand
        lpComando.CommandText = lpSQL
        lpComando.CommandType = CommandType.Text
        lpComando.Connection = lpConexion

        lpLector = lpComando.ExecuteReader
        Try
            Do While lpLector.Read

                wpTotalPreguntasDisponibles = wpTotalPreguntasDisponibles + 1
                ' The count and the array restart empty on each load and ReDim Preserve grows the
                ' array one row at a time from there, so a load ends with exactly its own rows, each
                ' starting unused.
                ReDim Preserve waPreguntasDisponibles(wpTotalPreguntasDisponibles - 1)

                waPreguntasDisponibles(wpTotalPreguntasDisponibles - 1).Examen = 0
                waPreguntasDisponibles(wpTotalPreguntasDisponibles - 1).idQuestion = lpLector.Item("IdQuestion")
                waPreguntasDisponibles(wpTotalPreguntasDisponibles - 1).ComplexityLevel = lpLector.Item("ComplexityLevel")
                waPreguntasDisponibles(wpTotalPreguntasDisponibles - 1).ObligatedInclusion = lpLector.Item("ObligatedInclusion")
                waPreguntasDisponibles(wpTotalPreguntasDisponibles - 1).AllReadyUsedInExam = False

            Loop
        Finally
            lpLector.Close()
            lpConexion.Close()
        End Try

        wpResultado = ""

    End Sub

    ' ************************************************************************************
    '                           GeneraExams
    ' ************************************************************************************
    Public Sub GeneraExams()

        ' Method 1 fills waExamenPreguntas level by level: all basic, then intermediate, advanced
        ' and complex. Method 2 makes NumPreguntas random picks. On the first draw that returns 0
        ' it sets NumError to the level that ran out (1 to 4, always 1 in method 2) and exits.
        ' Resultado then stays as the load left it, and the picks made so far remain flagged as
        ' used.
        Dim lpNumCiclo As Int32
        Dim lpIdPregunta As Int32

        wpIndiceResultado = 0
        wpNumError = 0


        Select Case wpMetodo
            Case 1  ' Basado en la distribución por nivel de complejidad

                ' Debe evaluar el número de preguntas basicas requeridas
                For lpNumCiclo = 1 To wpNumPreguntasBasicas

                    ' Obtiene la llave primaria de la Pregunta a Seleccionar
                    lpIdPregunta = Me.DamePregunta(1)
                    If lpIdPregunta = 0 Then
                        ' No es posible localizar preguntas basicas
                        wpNumError = 1
                        Exit Sub
                    End If

                    wpIndiceResultado = wpIndiceResultado + 1
                    ReDim Preserve waExamenPreguntas(wpIndiceResultado - 1)

                    waExamenPreguntas(wpIndiceResultado - 1).Examen = 0
                    waExamenPreguntas(wpIndiceResultado - 1).idQuestion = lpIdPregunta
                    waExamenPreguntas(wpIndiceResultado - 1).ComplexityLevel = 1       ' Basica

                Next

                ' Debe evaluar el número de preguntas intermedias requeridas
                For lpNumCiclo = 1 To wpNumPreguntasIntermedias

                    ' Obtiene la llave primaria de la Pregunta a Seleccionar
                    lpIdPregunta = Me.DamePregunta(2)
                    If lpIdPregunta = 0 Then
                        ' No es posible localizar preguntas intermedias
                        wpNumError = 2
                        Exit Sub
                    End If

                    wpIndiceResultado = wpIndiceResultado + 1
                    ReDim Preserve waExamenPreguntas(wpIndiceResultado - 1)

                    waExamenPreguntas(wpIndiceResultado - 1).Examen = 0
                    waExamenPreguntas(wpIndiceResultado - 1).idQuestion = lpIdPregunta
                    waExamenPreguntas(wpIndiceResultado - 1).ComplexityLevel = 2       ' Intermedia

                Next

                ' Debe evaluar el número de preguntas avanzadas requeridas
                For lpNumCiclo = 1 To wpNumPreguntasAvanzadas

                    ' Obtiene la llave primaria de la Pregunta a Seleccionar
                    lpIdPregunta = Me.DamePregunta(3)
                    If lpIdPregunta = 0 Then
                        ' No es posible localizar preguntas avanzadas
                        wpNumError = 3
                        Exit Sub
                    End If

                    wpIndiceResultado = wpIndiceResultado + 1
                    ReDim Preserve waExamenPreguntas(wpIndiceResultado - 1)

                    waExamenPreguntas(wpIndiceResultado - 1).Examen = 0
                    waExamenPreguntas(wpIndiceResultado - 1).idQuestion = lpIdPregunta
                    waExamenPreguntas(wpIndiceResultado - 1).ComplexityLevel = 3       ' Avanzada

                Next

                ' Debe evaluar el número de preguntas de alta complejidad requeridas
                For lpNumCiclo = 1 To wpNumPreguntasComplejas

                    ' Obtiene la llave primaria de la Pregunta a Seleccionar
                    lpIdPregunta = Me.DamePregunta(4)
                    If lpIdPregunta = 0 Then
                        ' No es posible localizar preguntas de alta complejidad
                        wpNumError = 4
                        Exit Sub
                    End If

                    wpIndiceResultado = wpIndiceResultado + 1
                    ReDim Preserve waExamenPreguntas(wpIndiceResultado - 1)

                    waExamenPreguntas(wpIndiceResultado - 1).Examen = 0
                    waExamenPreguntas(wpIndiceResultado - 1).idQuestion = lpIdPregunta
                    waExamenPreguntas(wpIndiceResultado - 1).ComplexityLevel = 4       ' Complejo

                Next

            Case 2  ' Selección Aleatoria
                For lpNumCiclo = 1 To wpNumPreguntas

                    ' Obtiene la llave primaria de la Pregunta a Seleccionar
                    lpIdPregunta = Me.DamePreguntaAzar
                    If lpIdPregunta = 0 Then
                        ' No es posible localizar preguntas
                        wpNumError = 1
                        Exit Sub
                    End If

                    wpIndiceResultado = wpIndiceResultado + 1
                    ReDim Preserve waExamenPreguntas(wpIndiceResultado - 1)

                    waExamenPreguntas(wpIndiceResultado - 1).Examen = 0
                    waExamenPreguntas(wpIndiceResultado - 1).idQuestion = lpIdPregunta
                    waExamenPreguntas(wpIndiceResultado - 1).ComplexityLevel = 1       ' Basica

                Next

        End Select

        ' Formar la cadena de resultados, eliminado la última coma

        For lpNumCiclo = 0 To wpIndiceResultado - 1
            ' Appends to wpResultado, which the load methods set to empty. Run a load first so the
            ' list starts empty.
            wpResultado = wpResultado + waExamenPreguntas(lpNumCiclo).idQuestion.ToString
            wpResultado = wpResultado + ","
        Next lpNumCiclo

        ' Drops the trailing comma, so "12,7,30," becomes "12,7,30". With no questions picked, Len
        ' is 0 and Left gets -1, which raises an ArgumentException.
        wpResultado = Left(wpResultado, Len(wpResultado) - 1)

    End Sub

    ' ***********************************************************************************
    '                           DamePregunta   (Por nivel de complejidad)
    ' ***********************************************************************************
    Public Function DamePregunta(ByVal prmNivelComplejidad As Integer) As Integer

        ' Draws one unused question of the given level and flags it as used. It relies on
        ' waPreguntasDisponibles being sorted by ComplexityLevel (the ORDER BY in the load query),
        ' so each level sits in one contiguous run from lower to upper. Returns 0 when the level
        ' is absent or every question in its run is used. Callers read 0 as "none found", so a
        ' question whose id is 0 can't be told apart from a miss.
        Dim lpCiclo As Int32
        Dim lpIndiceInferiorEncontrado As Int32
        Dim lpIndiceSuperiorEncontrado As Int32
        Dim lpBanderaLimiteInferiorEncontrado As Boolean
        Dim lpBanderaLimiteSuperiorEncontrado As Boolean
        Dim lpIdPreguntaElegida As Int32
        Dim lpCantidadRegistrosRandom As Int32
        Dim lpPosicionRandomDentroRango As Int32

        lpIndiceInferiorEncontrado = 0
        lpIndiceSuperiorEncontrado = 0
        lpBanderaLimiteInferiorEncontrado = False
        lpBanderaLimiteSuperiorEncontrado = False

        lpIdPreguntaElegida = 0
        lpCantidadRegistrosRandom = 0

        ' -----------------------------------------------------------------------------------
        '  Primero determina el rango que existe en el arreglo para preguntas que cumplan
        '   con el nivel de complejidad y que no hayan sido seleccionadas actualmente
        ' -----------------------------------------------------------------------------------
        For lpCiclo = 0 To UBound(waPreguntasDisponibles)
            ' Until the first entry of the level is seen, look for the lower bound. After that,
            ' the first entry of another level ends the run.
            If Not lpBanderaLimiteInferiorEncontrado Then
                ' Evaluar si la pregunta actual cumple con las características
                If waPreguntasDisponibles(lpCiclo).ComplexityLevel = prmNivelComplejidad Then
                    lpIndiceInferiorEncontrado = lpCiclo
                    lpBanderaLimiteInferiorEncontrado = True
                End If
            Else
                ' Buscar el límite superior, esto es, el primer Registro donde cambia el nivel de complejidad
                If (waPreguntasDisponibles(lpCiclo).ComplexityLevel <> prmNivelComplejidad) Then
                    ' The run ends one before the first mismatch. For example, levels 1,1,2,2,2,3
                    ' searched for level 2 give lower 2 and upper 4.
                    lpIndiceSuperiorEncontrado = lpCiclo - 1
                    lpBanderaLimiteSuperiorEncontrado = True
                    Exit For
                End If
            End If
        Next lpCiclo

        ' No existen preguntas con el nivel de complejidad solicitado
        If Not lpBanderaLimiteInferiorEncontrado Then
            ' The level does not occur among the loaded candidates.
            Return 0
        End If

        If Not lpBanderaLimiteSuperiorEncontrado Then
            ' No later level followed, so the run reaches the last element.
            lpIndiceSuperiorEncontrado = UBound(waPreguntasDisponibles)
        End If


        ' Determinar los Valores Válidos para Hacer el Random 
        ' Restarle el Indice Inferior encontrado al superior para ver los registros posibles
        lpCantidadRegistrosRandom = lpIndiceSuperiorEncontrado - lpIndiceInferiorEncontrado

        ' Validar que haya elementos posibles para seleccionar
        If lpCantidadRegistrosRandom >= 0 Then
            ' Inicializar el generador de números aleatorios
            Randomize()
            ' Intentar 10 veces encontrar un registro no seleccionado aleatoriamente
            For lpCiclo = 0 To 10
                ' Rnd is in [0,1) and the Double is rounded to Int32 on assignment, so the offset
                ' covers 0 to the count inclusive. With lower 2 and upper 4 the count is 2, and 2
                ' * 0.8 = 1.6 rounds to 2, giving index 4, the last of the run.
                lpPosicionRandomDentroRango = lpCantidadRegistrosRandom * Rnd()

                ' Verificar que la pregunta no haya sido seleccionada y si no utilizarla.
                If Not waPreguntasDisponibles(lpIndiceInferiorEncontrado + lpPosicionRandomDentroRango).AllReadyUsedInExam Then
                    lpIdPreguntaElegida = waPreguntasDisponibles(lpIndiceInferiorEncontrado + lpPosicionRandomDentroRango).idQuestion
                    waPreguntasDisponibles(lpIndiceInferiorEncontrado + lpPosicionRandomDentroRango).AllReadyUsedInExam = True
                    ' Setting the counter to 10 makes Next step it to 11, so the loop ends right
                    ' after the first hit. With no hit it makes at most 11 random tries.
                    lpCiclo = 10
                End If
            Next lpCiclo
            ' All 11 tries landed on used entries. Scan the run from top to bottom and take the
            ' first unused one, or leave 0 if none is left.
            If lpIdPreguntaElegida = 0 Then
                ' Revision Exhaustiva, de máximo al mínimo en el rango para encontrar alguna pregunta disponible
                For lpCiclo = lpIndiceSuperiorEncontrado To lpIndiceInferiorEncontrado Step -1
                    If Not waPreguntasDisponibles(lpCiclo).AllReadyUsedInExam Then
                        lpIdPreguntaElegida = waPreguntasDisponibles(lpCiclo).idQuestion
                        waPreguntasDisponibles(lpCiclo).AllReadyUsedInExam = True
                        Exit For
                    End If
                Next lpCiclo
            End If
            Return lpIdPreguntaElegida
        End If

    End Function

    ' ***********************************************************************************
    '                           DamePreguntaAzar (Aleatorio)
    ' ***********************************************************************************
    Public Function DamePreguntaAzar() As Integer

        ' Same draw as DamePregunta over the whole array, ignoring level. Needs a prior load,
        ' because UBound raises when the array was never filled.
        Dim lpCiclo As Int32
        Dim lpIndiceInferiorAEvaluar As Int32
        Dim lpIndiceSuperiorAEvaluar As Int32

        Dim lpIdPreguntaElegida As Int32
        Dim lpCantidadRegistrosRandom As Int32
        Dim lpPosicionRandomDentroRango As Int32

        lpIdPreguntaElegida = 0
        lpCantidadRegistrosRandom = 0

        ' Determinar los Valores Válidos para Hacer el Random 
        lpIndiceInferiorAEvaluar = 0
        lpIndiceSuperiorAEvaluar = UBound(waPreguntasDisponibles)

        ' Restarle el Indice Inferior encontrado al superior para ver los registros posibles
        lpCantidadRegistrosRandom = lpIndiceSuperiorAEvaluar - lpIndiceInferiorAEvaluar

        If lpCantidadRegistrosRandom >= 0 Then
            ' Inicializar el generador de números aleatorios
            Randomize()
            ' Intentar 10 veces encontrar una posición no escogida aleatoriamente
            For lpCiclo = 0 To 10
                ' The offset rounds into 0..upper inclusive. For example, 5 entries give upper 4,
                ' and 4 * 0.3 = 1.2 rounds to index 1.
                lpPosicionRandomDentroRango = lpCantidadRegistrosRandom * Rnd()
                ' Verificar que la pregunta no haya sido seleccionada y si no utilizarla.
                If Not waPreguntasDisponibles(lpIndiceInferiorAEvaluar + lpPosicionRandomDentroRango).AllReadyUsedInExam Then
                    lpIdPreguntaElegida = waPreguntasDisponibles(lpIndiceInferiorAEvaluar + lpPosicionRandomDentroRango).idQuestion
                    waPreguntasDisponibles(lpIndiceInferiorAEvaluar + lpPosicionRandomDentroRango).AllReadyUsedInExam = True
                    lpCiclo = 10
                End If
            Next lpCiclo
            If lpIdPreguntaElegida = 0 Then
                ' Revision Exhaustiva, de máximo al mínimo en el rango para encontrar alguna pregunta disponible
                For lpCiclo = lpIndiceSuperiorAEvaluar To lpIndiceInferiorAEvaluar Step -1
                    If Not waPreguntasDisponibles(lpCiclo).AllReadyUsedInExam Then
                        lpIdPreguntaElegida = waPreguntasDisponibles(lpCiclo).idQuestion
                        waPreguntasDisponibles(lpCiclo).AllReadyUsedInExam = True
                        Exit For
                    End If
                Next
            End If
            Return lpIdPreguntaElegida
        End If

    End Function

    ''' <summary>
    ''' Replaces every occurrence of the target id in the current exam and rebuilds Resultado from
    ''' the whole array. Needs GeneraExams to have filled waExamenPreguntas. The used flags in
    ''' waPreguntasDisponibles are left unchanged.
    ''' </summary>
    Public Sub CambiaPregunta(ByVal prmIDPreguntaDestino As Int32, ByVal prmIdPreguntaReemplazo As Int32)

        ' Buscar IDPreguntaDestino en el Examen y reemplazarla por Preguntaa Reemplazo
        Dim lpCiclo As Int32

        For lpCiclo = 0 To UBound(waExamenPreguntas)
            If waExamenPreguntas(lpCiclo).idQuestion = prmIDPreguntaDestino Then
                waExamenPreguntas(lpCiclo).idQuestion = prmIdPreguntaReemplazo
            End If
        Next lpCiclo

        ' Recalcular el Resultados

        wpResultado = ""

        ' Formar la cadena de resultados, eliminado la última coma

        For lpCiclo = 0 To UBound(waExamenPreguntas)
            wpResultado = wpResultado + waExamenPreguntas(lpCiclo).idQuestion.ToString
            wpResultado = wpResultado + ","
        Next lpCiclo

        ' Same trailing-comma drop as in GeneraExams, with the same ArgumentException when the
        ' string is empty.
        wpResultado = Left(wpResultado, Len(wpResultado) - 1)

    End Sub

    ' ************************************************************************************
    '                           Inicializa  ( INCLUYE IMAGENES )
    ' ************************************************************************************
    Public Sub Inicializa2()

        ' Declara Variables
        Dim lpComando As OleDbCommand
        ' Same as Inicializa, but it also reads Media and IncludesImage to filter the candidates.
        Dim lpConexion As OleDbConnection
        Dim lpLector As OleDbDataReader
        Dim lpSQL As String

        ' Totalizador de preguntas disponibles
        wpTotalPreguntasDisponibles = 0
        ReDim waPreguntasDisponibles(-1)

        ' Valida los datos a trabajar

        If wpConnectionString = "" Then
            Throw New ApplicationException("The Connection String is Incorrect")
        End If

        If wpIDMateria = 0 Then
            Throw New ApplicationException("The Subject is Incorrect")
        End If

        If wpIdSubTema = "" Then
            ' Si el subtema no esta informado usa el idTema

            If wpIdTema = "" Then
                Throw New ApplicationException("The Theme/Subtheme is Incorrect")
            End If

            lpSQL = " SELECT " _
                        & "  Q.[idQuestion]  ," _
                        & "        Q.[ComplexityLevel]  ," _
                        & "        Q.[ObligatedInclusion]  ," _
                        & "        Q.[Media]  ," _
                        & "        Q.[IncludesImage]  " _
                    & "FROM       tblQuestion As Q  " _
                    & "WHERE    Q.[OutOfUse] = 0  " _
                    & "AND      Q.[IdTheme] IN (" + NormalizaLista(wpIdTema) + ")  " _
                    & "AND      Q.[QuestionFormatType] IN (" + NormalizaLista(wpIdFormatoPregunta) + ")  " _
                    & "AND      Q.[idQuestion] NOT IN (SELECT DISTINCT RQ.[idQuestion] FROM tblReading_Question As RQ)  " _
                    & "ORDER BY Q.[ComplexityLevel]"
        Else
            lpSQL = " SELECT " _
                        & "  Q.[idQuestion]  ," _
                        & "        Q.[ComplexityLevel]  ," _
                        & "        Q.[ObligatedInclusion]  ," _
                        & "        Q.[Media]  ," _
                        & "        Q.[IncludesImage]  " _
                   & "FROM       tblQuestion As Q   " _
                   & "WHERE    Q.[OutOfUse] = 0  " _
                   & "AND      Q.[IdSubTheme] IN (" + NormalizaLista(wpIdSubTema) + ")  " _
                   & "AND      Q.[QuestionFormatType] IN (" + NormalizaLista(wpIdFormatoPregunta) + ")  " _
                   & "AND      Q.[idQuestion] NOT IN (SELECT DISTINCT RQ.[idQuestion] FROM tblReading_Question As RQ)  " _
                   & "ORDER BY Q.[ComplexityLevel] "

        End If

        Select Case wpMetodo
            Case 1
                If wpNumPreguntas <> wpNumPreguntasBasicas + wpNumPreguntasIntermedias + wpNumPreguntasAvanzadas + wpNumPreguntasComplejas Then
                    Throw New ApplicationException("The question distribution is not equivalent to the number of questions for the exam")
                End If
            Case 2
                ' OK
            Case Else
                Throw New ApplicationException("No such Method for Exam Generation")
        End Select

        ' Conectar y procesar los datos
        lpConexion = New OleDbConnection

        lpConexion.ConnectionString = wpConnectionString
        lpConexion.Open()

        lpComando = New OleDbCommand
        lpComando.CommandText = lpSQL
        lpComando.CommandType = CommandType.Text
        lpComando.Connection = lpConexion

        lpLector = lpComando.ExecuteReader
        Try
            Do While lpLector.Read
                ' EVALUAR SI LA PREGUNTA INCLUIYE IMAGENES
                If Not lpLector.Item("IncludesImage") Then

                    ' A question that claims no image is taken as is.
                    wpTotalPreguntasDisponibles = wpTotalPreguntasDisponibles + 1
                    ReDim Preserve waPreguntasDisponibles(wpTotalPreguntasDisponibles - 1)

                    waPreguntasDisponibles(wpTotalPreguntasDisponibles - 1).Examen = 0
                    waPreguntasDisponibles(wpTotalPreguntasDisponibles - 1).idQuestion = lpLector.Item("IdQuestion")
                    waPreguntasDisponibles(wpTotalPreguntasDisponibles - 1).ComplexityLevel = lpLector.Item("ComplexityLevel")
                    waPreguntasDisponibles(wpTotalPreguntasDisponibles - 1).ObligatedInclusion = lpLector.Item("ObligatedInclusion")
                    waPreguntasDisponibles(wpTotalPreguntasDisponibles - 1).AllReadyUsedInExam = False

                Else
                    ' A question that claims an image is kept only when Media is present and ends in
                    ' an image extension. Otherwise it is left out of the candidates.
                    If Not IsDBNull(lpLector.Item("Media")) Then
                        If EsArchivoDeImagen(lpLector.Item("Media")) Then
                            wpTotalPreguntasDisponibles = wpTotalPreguntasDisponibles + 1
                            ReDim Preserve waPreguntasDisponibles(wpTotalPreguntasDisponibles - 1)

                            waPreguntasDisponibles(wpTotalPreguntasDisponibles - 1).Examen = 0
                            waPreguntasDisponibles(wpTotalPreguntasDisponibles - 1).idQuestion = lpLector.Item("IdQuestion")
                            waPreguntasDisponibles(wpTotalPreguntasDisponibles - 1).ComplexityLevel = lpLector.Item("ComplexityLevel")
                            waPreguntasDisponibles(wpTotalPreguntasDisponibles - 1).ObligatedInclusion = lpLector.Item("ObligatedInclusion")
                            waPreguntasDisponibles(wpTotalPreguntasDisponibles - 1).AllReadyUsedInExam = False
                        End If
                    End If
                End If
            Loop
        Finally
            lpLector.Close()
            lpConexion.Close()
        End Try

        wpResultado = ""

    End Sub
    ' ************************************************************************************
    '                           EsArchivoDeImagen
    ' *********************************************************************
    Public Function EsArchivoDeImagen(ByVal prmFullName As String) As Boolean

        ' Decides by the text after the last dot, lowercased. "maps/World.PNG" gives ".png" and
        ' True, while "a.png.bak" gives ".bak" and False.
        Dim lpRegresa As Boolean = False

        Try


            ' Extensions
            Dim lpExtension As String

            ' With no dot, LastIndexOf returns -1 and Substring(-1) raises. A Nothing name raises
            ' as well. Both land in the Catch and return False.
            lpExtension = prmFullName.Substring(prmFullName.LastIndexOf(".")).ToLower()

            Select Case lpExtension
                Case ".gif"
                    lpRegresa = True
                Case ".jpeg"
                    lpRegresa = True
                Case ".png"
                    lpRegresa = True
                Case ".tiff"
                    lpRegresa = True
                Case ".art"
                    lpRegresa = True
                Case ".cin"
                    lpRegresa = True
                Case ".cpt"
                    lpRegresa = True
                Case ".dpx"
                    lpRegresa = True
                Case ".exr"
                    lpRegresa = True
                Case ".fpx"
                    lpRegresa = True
                Case ".iff"
                    lpRegresa = True
                Case ".ilbm"
                    lpRegresa = True
                Case ".lbm"
                    lpRegresa = True
                Case ".jpg"
                    lpRegresa = True
                Case ".jpg2"
                    lpRegresa = True
                Case ".jp2"
                    lpRegresa = True
                Case ".mng"
                    lpRegresa = True
                Case ".pbm"
                    lpRegresa = True
                Case ".pcd"
                    lpRegresa = True
                Case ".pcx"
                    lpRegresa = True
                Case ".pgm"
                    lpRegresa = True
                Case ".ppm"
                    lpRegresa = True
                Case ".psd"
                    lpRegresa = True
                Case ".tga"
                    lpRegresa = True
                Case ".tpic"
                    lpRegresa = True
                Case ".tif"
                    lpRegresa = True
                Case ".wbmp"
                    lpRegresa = True
                Case ".xbm"
                    lpRegresa = True
                Case ".xcf"
                    lpRegresa = True
                Case ".xpm"
                    lpRegresa = True
                Case ".bmp"
                    lpRegresa = True
                Case ".ico"
                    lpRegresa = True
                Case Else
                    lpRegresa = False
            End Select

        Catch ex As Exception
            Return False
        End Try

        Return lpRegresa

    End Function

    ' ************************************************************************************
    '                           NormalizaLista
    '   Convierte cada elemento de una lista separada por comas en un literal SQL seguro
    ' ************************************************************************************
    Private Function NormalizaLista(ByVal prmLista As String) As String

        ' Rewrites each comma-separated item as an SQL literal for the IN lists. For example, " 3,
        ' 07 ,abc" becomes "3,7,'abc'".
        Dim lpElementos() As String
        Dim lpCiclo As Int32
        Dim lpElemento As String
        Dim lpNumero As Int64

        ' An empty or unset list is returned unchanged.
        If prmLista = "" Then
            Return prmLista
        End If

        lpElementos = prmLista.Split(","c)
        For lpCiclo = 0 To UBound(lpElementos)
            lpElemento = lpElementos(lpCiclo).Trim()
            ' Integers are re-emitted in invariant digits, with a sign and surrounding spaces
            ' allowed, so "-05" becomes "-5". Values beyond the Int64 range fail here and fall
            ' through to quoting.
            If Int64.TryParse(lpElemento, NumberStyles.Integer, CultureInfo.InvariantCulture, lpNumero) Then
                lpElementos(lpCiclo) = lpNumero.ToString(CultureInfo.InvariantCulture)
            ElseIf lpElemento.Length >= 2 AndAlso lpElemento.StartsWith("'") AndAlso lpElemento.IndexOf("'", 1) = lpElemento.Length - 1 Then
                lpElementos(lpCiclo) = lpElemento
            ElseIf lpElemento <> "" Then
                ' Everything else is wrapped in quotes with inner quotes doubled, so O'Neil
                ' becomes 'O''Neil'. An item that is blank after trimming keeps its original text.
                lpElementos(lpCiclo) = "'" & lpElemento.Replace("'", "''") & "'"
            End If
        Next lpCiclo

        Return String.Join(",", lpElementos)

    End Function
#End Region

End Class
