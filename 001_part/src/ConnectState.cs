public sealed partial class RasDialer
{
    /// <summary>
    /// 接続の状態 (RASCONNSTATE)。値はダイアルアップ サービスが書き込み、このクラスは名前で読みません。
    /// </summary>
    private enum ConnectState
    {
    }
}
