''' <summary>
''' Groups the program's enumerations as nested types of one class, referred to as
''' clsEnums.wgEnum_... elsewhere. Each member has an explicit value starting at 1, so none is 0,
''' and an unassigned variable of these types, which defaults to 0, matches no named member.
''' </summary>
Public Class clsEnums

    Public Enum wgEnum_ExamEvaluationFormatType
        Escrito = 1
        Interactivo = 2
    End Enum

    Public Enum wgEnum_ExamOrigin
        Generado = 1
        Importado = 2
        Copia = 3
    End Enum

    Public Enum wgEnum_QuestionOrigin
        Computadora = 1
        Importada = 2
    End Enum

    Public Enum wgEnum_ExamFormatType
        Evaluacion = 1
        Educativo = 2
        Guia_Estudio = 3
        Simulacion = 4
    End Enum

    Public Enum wgEnum_ExamGenerationType
        Automatico = 1
        Random = 2
        Manual = 3
    End Enum

    Public Enum wgEnum_ExamTimeLimitType
        Sin_Limite = 1
        Suma_Pregunta = 2
        Predefinido_Maestro = 3
    End Enum

    ''' <summary>
    ''' Values are written out explicitly, so a stored number keeps mapping to the same member even
    ''' if members are reordered.
    ''' </summary>
    Public Enum wgEnum_EvaluationCategory
        Promedio = 1
        Puntos = 2
        Nada = 3
    End Enum

    Public Enum wgEnum_QuestionFormatType
        V_F = 1
        Yes_No = 2
        Opcion_Multiple_Una = 3
        Opcion_Multiple_Muchas = 4
        Abierta = 5
        Tipo_Ensayo = 6
        Completar = 7
        Relacionar = 8
        Secuencia = 9
        Comprension_Lectura = 10
        Matematica_Una = 11
        Matematica_Muchas = 12
    End Enum

    Public Enum wgEnum_QuestionComplexityLevel
        Basico = 1
        Intermedio = 2
        Avanzado = 3
        Complejo = 4
    End Enum

End Class
