Imports ADODB

Namespace DbBeltaro

    ''' <summary>
    ''' Records a sent employee through ColaboradorDAL.
    ''' </summary>
    Public Class ColaboradorBLL
        Private ReadOnly _colaboradorDAL As ColaboradorDAL

        ''' <summary>
        ''' Each BLL builds its own DAL on the connection it is given, and the connection and
        ''' TipoBanco pass through unchanged.
        ''' </summary>
        Public Sub New(DBConexao As Connection, TipoBanco As Int16, OrigemServico As EOrigemServico)
            _colaboradorDAL = New ColaboradorDAL(DBConexao, TipoBanco, OrigemServico)
        End Sub

        ''' <summary>
        ''' The model is passed straight on, so any checks or writes happen in
        ''' ColaboradorDAL.Salvar.
        ''' </summary>
        Public Sub Salvar(colaborador As ColaboradorModel)
            _colaboradorDAL.Salvar(colaborador)
        End Sub
    End Class

    ''' <summary>
    ''' Stores a fetched statement page through InformePagamentoDAL.
    ''' </summary>
    Public Class InformePagamentoBLL
        Private ReadOnly _informePagamentoDAL As InformePagamentoDAL

        Public Sub New(DBConexao As Connection, TipoBanco As Int16)
            _informePagamentoDAL = New InformePagamentoDAL(DBConexao, TipoBanco)
        End Sub

        Public Sub SalvaInforme(informe As InformePagamentoDTO)
            _informePagamentoDAL.SalvaInforme(informe)
        End Sub
    End Class

    ''' <summary>
    ''' Marks sent notices through InformePagamentoDAL.
    ''' </summary>
    Public Class InformeNotificacaoBLL
        Private ReadOnly _informePagamentoDAL As InformePagamentoDAL

        ''' <summary>
        ''' InformePagamentoBLL and InformeNotificacaoBLL wrap the same DAL class, but each instance
        ''' holds its own DAL object.
        ''' </summary>
        Public Sub New(DBConexao As Connection, TipoBanco As Int16)
            _informePagamentoDAL = New InformePagamentoDAL(DBConexao, TipoBanco)
        End Sub

        ''' <summary>
        ''' The list goes to the DAL as given, and an empty list is not filtered out here.
        ''' </summary>
        Public Sub ConfirmaEnvio(notificacoes As List(Of InformeNotificacaoModel))
            _informePagamentoDAL.ConfirmaEnvio(notificacoes)
        End Sub
    End Class

End Namespace
