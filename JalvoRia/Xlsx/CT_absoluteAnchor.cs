namespace JalvoRia.Xlsx
{
/// <summary>
/// DrawingML - SpreadSheet Drawing
/// 絶対アンカー
/// <para>構文：CT_AbsoluteAnchor</para>
/// <para>親　：なし</para>
/// <para>子　：[oneCellAnchor], [sp], [grpSp], [graphicFrame], [cxnSp], [pic], [clientData]</para>
/// </summary>
internal class CT_absoluteAnchor : XlsxBase
    {
        /// <summary>アンカーのプロパティを指定する。</summary>
        internal CT_clientData clientData;

        /// <summary>
        /// コンストラクタ
        /// </summary>
        public CT_absoluteAnchor()
        {
        }

        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <param name="node">ノード</param>
        /// <param name="p">親タグ</param>
        public CT_absoluteAnchor(XlsxNode node, XlsxBase p)
        {
            // Only a node constructor exists, and GetElementData is not overridden here, so
            // parsing is what the base class does.
            this.SetParent(p);
            this.GetElementData(node);
        }

        /// <summary>
        /// 廃棄
        /// .NETの慣習例としてフィールドに別のクラスの解放可能なオブジェクトが含まれている場合、そのクラスの Dispose() メソッドを呼び出す必要があります
        /// </summary>
        /// <param name="disposing">disposing是true:マネージリソース/非マネージリソース両方を解放可能な場合呼び出される, .falseの場合は非マネージリソースのみを解放</param>
        protected override void Dispose(bool disposing)
        {
            // Dispose releases only the clientData reference and leaves the rest to the base
            // class.
            if (!this.disposed)
            {
                if (disposing)
                {
                    // マネージド オブジェクトのここで削除...
                    this.clientData = null;
                }

                // アンマネージド オブジェクトのここで削除...
            }

            // 親クラスのDispose()を呼び出します.
            base.Dispose(disposing);
        }
    }
}
