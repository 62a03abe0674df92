/*
 * Builds a fresh XML document from scratch: a UTF-8 declaration, a namespaced root element named
 * by m_sRootText, and an id attribute on that root taken from m_sId. It also adds child elements
 * only when no element with the same text is already present. All document access goes through the
 * base class, so a derived class must assign m_XmlDocument, m_sRootText, m_sId and m_xmlns before
 * CreateXmlDocument runs. Three small checks report whether a string parses as an int, a float or
 * a date.
 */
using System;
using System.Xml;

namespace PrineVio
{
    /// <summary>
    /// XMLドキュメントの管理を行う
    /// </summary>
    public class CTMLXmlDoc : CTMLXmlDocument
    {
        // メンバ
        protected string m_sRootText;   // ルートに書き込む値
        /// <summary>
        /// CreateXmlDocument writes this as the root's id attribute, and GetRootAttributeValue in
        /// the base class reads it back.
        /// </summary>
        protected string m_sId;         // ドキュメントの固有値ＩＤ

        /// <summary>
        ///	クラスの初期化
        /// </summary>
        public CTMLXmlDoc()
        {
        }


        /// <summary>
        /// XMLドキュメントを生成し XML宣言とルート要素を挿入する
        /// </summary>
        protected void CreateXmlDocument()
        {
            //全てのノードを削除
            m_XmlDocument.RemoveAll();

            // XML宣言を作成して追加
            // String version は XML バージョンを表す文字列です。
            // String encodingType は、文字エンコーディングを表す文字列です。 
            // String standalone は、スタンドアロン文書であるかどうかを表す文字列です。
            XmlDeclaration newDeclaration = m_XmlDocument.CreateXmlDeclaration(
                "1.0", "UTF-8", null);
            // The declaration must be appended before the root so that it is the first node.
            // RemoveAll above ensures no earlier root is left, since a document can hold only one
            // root element.
            m_XmlDocument.AppendChild(newDeclaration);

            //ルート要素を作って追加
            XmlElement newRoot = m_XmlDocument.CreateElement(m_sRootText, m_xmlns);
            // The root must be attached before the next call, because the two-argument
            // CreateXMLAttribute targets DocumentElement and would otherwise fail silently.
            m_XmlDocument.AppendChild(newRoot);

            // ルート要素にid属性を追加
            CreateXMLAttribute("id", m_sId);
        }

        /// <summary>
        /// 指定した要素エレメントに 要素を出力
        /// </summary>
        /// <param name="inElementName"></param>
        /// <param name="inExaminer"></param>
        /// <returns></returns>
        protected XmlElement AddRegisterElement(string inElementName, string inExaminer)
        {
            XmlElement nodeElem = null;

            // Creation is skipped when any non-root element named inElementName, anywhere in the
            // document, already has inExaminer as its text. So null comes back both for a
            // duplicate and for a failed create.
            if (false == IsNodesInnerText(inElementName, inExaminer))
            {
                nodeElem = CreateXMLElement(inElementName, inExaminer);
            }
            return nodeElem;
        }


        /// <summary>
        /// 指定したid属性の要素を取得または作成し 未登録の子要素を追加する
        /// </summary>
        /// <param name="sOwnerTitle"></param>
        /// <param name="sTitle"></param>
        /// <param name="ss"></param>
        protected void SaveXml_Sub(String sOwnerTitle, String[] sTitle, String[] ss)
        {
            XmlElement root = m_XmlDocument.DocumentElement;
            // ss[0] is both the id used to find the owner element and the id written onto a new
            // one. sTitle and ss are read as parallel arrays, so ss needs at least one entry and
            // at least sTitle.Length entries.
            System.Xml.XmlElement nodeElem = GetElementbyAttributeID(sOwnerTitle, ss[0]);

            // 指定したエレメントが nullでなければ情報を更新
            if (nodeElem == null)
            {
                // nullならば新規に作成する
                nodeElem = m_XmlDocument.CreateElement(sOwnerTitle, m_xmlns);
                root.AppendChild(nodeElem);
                //特定の値だよ
                CreateXMLAttribute(nodeElem, "id", ss[0]);
            }

            // Titles are compared against the children's text, not their names. For example, if
            // the owner already has a child whose text is "x", a title "x" is skipped; otherwise
            // an element named sTitle[i] holding ss[i] is appended.
            for (int i = 0; i < sTitle.Length; ++i)
            {
                // 子要素に登録されていなければ
                if (false == IsChildNodesInnerText(nodeElem, sTitle[i]))
                {
                    // 新規に作成する
                    CreateXMLElement(nodeElem, sTitle[i], ss[i]);
                }
            }
        }

        /// <summary>
        /// 文字列がＩＮＴ型に変換できるか判定する
        /// </summary>
        /// <param name="inStr"></param>
        /// <returns></returns>
        protected bool IsInt32(string inStr)
        {
            bool bRetVal = false;
            try
            {
                // Int32.Parse throws on null, empty, non-numeric or out-of-range input, and the
                // empty catch turns all of these into false.
                int a = Int32.Parse(inStr);
                if (inStr.IndexOf(".") > -1) throw new Exception();
                bRetVal = true;
            }
            catch
            {

            }
            return bRetVal;
        }

        /// <summary>
        /// 文字列が浮動小数点数型に変換できるか判定する
        /// </summary>
        /// <param name="inStr"></param>
        /// <returns></returns>
        protected bool IsSingle(string inStr)
        {
            bool bRetVal = false;
            try
            {
                // Single.Parse follows the current culture and accepts decimal points and
                // exponents, so both "10" and "1.5" give true; null or text throws and gives
                // false.
                float a = Single.Parse(inStr);
                bRetVal = true;
            }
            catch
            {

            }
            return bRetVal;
        }


        /// <summary>
        /// 文字列が日付型に変換できるか判定する
        /// </summary>
        /// <param name="inStr"></param>
        /// <returns></returns>
        protected bool IsDate(string inStr)
        {
            bool bRetVal = false;
            try
            {
                // DateTime.Parse uses the current culture's date formats. Any failure, including
                // null input, is caught and gives false.
                DateTime a = DateTime.Parse(inStr);
                bRetVal = true;
            }
            catch
            {

            }
            return bRetVal;
        }
    };

}
