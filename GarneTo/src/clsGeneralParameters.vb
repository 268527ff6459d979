Imports System.Data.OleDb
''' <summary>
''' The general parameters kept per language in tblGeneralParameters: the shares of basic,
''' intermediate, advanced and complex questions (fractions of an exam, summing to 1) that
''' clsSlidersControl takes for a "Customized" exam. With no row for the language they stay 0.
''' </summary>
Public Class clsGeneralParameters

#Region "Atributos"

    Private wpProportionBasicQuestions As Single
    Private wpProportionIntermediateQuestions As Single
    Private wpProportionAdvancedQuestions As Single
    Private wpProportionComplexQuestions As Single

    Private wpSelectQry As String = " SELECT    [ProportionBasicQuestions] " & _
                                    " ,         [ProportionIntermediateQuestions] " & _
                                    " ,         [ProportionAdvancedQuestions] " & _
                                    " ,         [ProportionComplexQuestions] " & _
                                    " FROM      tblGeneralParameters " & _
                                    " WHERE     [Language] = ? "

#End Region

#Region "Propiedades"

    ''' <summary>
    ''' Read-only, so the shares change only through New, which resets them to 0, and through Load.
    ''' </summary>
    Public ReadOnly Property ProportionBasicQuestions() As Single
        Get
            Return wpProportionBasicQuestions
        End Get
    End Property

    Public ReadOnly Property ProportionIntermediateQuestions() As Single
        Get
            Return wpProportionIntermediateQuestions
        End Get
    End Property

    Public ReadOnly Property ProportionAdvancedQuestions() As Single
        Get
            Return wpProportionAdvancedQuestions
        End Get
    End Property

    Public ReadOnly Property ProportionComplexQuestions() As Single
        Get
            Return wpProportionComplexQuestions
        End Get
    End Property

#End Region

#Region "Constructor"

    Public Sub New()
        wpProportionBasicQuestions = 0
        wpProportionIntermediateQuestions = 0
        wpProportionAdvancedQuestions = 0
        wpProportionComplexQuestions = 0
    End Sub

#End Region

#Region "Métodos de negocio"

    ''' <summary>
    ''' Opens and closes its own connection on every call. It can be called again for another
    ''' language, but a language with no row leaves the previous language's shares in place.
    ''' </summary>
    Public Sub Load(ByVal prmLanguage As UInt32)

        Dim cn As New OleDbConnection(clsGeneral.ConnectionString)
        Dim cmd As New OleDbCommand(wpSelectQry, cn)
        Dim reader As OleDbDataReader
        ' The UInt32 language id is passed as a typed parameter rather than spliced into the SQL
        ' text.
        cmd.Parameters.AddWithValue("@Language", prmLanguage)

        Try
            cn.Open()
            cmd.CommandType = CommandType.Text
            reader = cmd.ExecuteReader
            With reader
                ' When no row matches, the fields keep their previous values.
                Do While .Read
                    ' A null column becomes 0.0. IIf returns Object, so each value is converted to
                    ' Single on assignment; a stored 0.25 comes back as 0.25.
                    wpProportionBasicQuestions = IIf(IsDBNull(.Item("ProportionBasicQuestions")), 0.0, .Item("ProportionBasicQuestions"))
                    wpProportionIntermediateQuestions = IIf(IsDBNull(.Item("ProportionIntermediateQuestions")), 0.0, .Item("ProportionIntermediateQuestions"))
                    wpProportionAdvancedQuestions = IIf(IsDBNull(.Item("ProportionAdvancedQuestions")), 0.0, .Item("ProportionAdvancedQuestions"))
                    wpProportionComplexQuestions = IIf(IsDBNull(.Item("ProportionComplexQuestions")), 0.0, .Item("ProportionComplexQuestions"))
                Loop
                ' The reader is closed before the command and connection are disposed.
                .Close()
            End With
            cmd.Dispose()
            cn.Close()
            cn.Dispose()

        Catch ex As Exception
            ' Fields assigned before a failure keep their new values, so a failed load can leave a
            ' mix of old and new shares.
            reader = Nothing
            cmd.Dispose()
            If cn.State = ConnectionState.Open Then cn.Close()
            cn.Dispose()
            ' The message is prefixed with the runtime type name and ".Load", and the original
            ' error is kept as InnerException.
            Throw New Exception(Me.GetType.ToString & ".Load: " & ex.Message, ex)
        End Try

    End Sub

#End Region

End Class
