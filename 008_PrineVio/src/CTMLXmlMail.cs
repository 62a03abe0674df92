/*
 * Keeps mail settings in a namespaced XML file. POP entries are keyed by an id and hold hostname,
 * username and a byte-shifted password; send-address entries are keyed by "to" or "cc" and hold
 * Address children. The constructor creates the XmlDocument and sets the path, root name, root id
 * and namespace that CTMLXmlDoc.CreateXmlDocument needs. LoadXml then either loads the file or
 * builds and saves a new one, so it has to run before the getters and setters. The setters change
 * only the in-memory document until SaveXmlDocument runs; SettingMail saves after adding its
 * default entries.
 */
using System.Collections.Generic;
using System.Text;
using System.Xml;

namespace PrineVio
{
    /// <summary>
    /// XMLドキュメントの管理を行う
    /// </summary>
    public class CTMLXmlMail : CTMLXmlDoc
    {
        /// <summary>
        /// 項目タグ名称列挙子
        /// </summary>
        public enum RENRENIAMailMobileTagName
        {
            /// <summary>
            /// Each value is used as an index into TagNames, so the enum order must match the array
            /// order.
            /// </summary>
            kRENRENIAMailPOP,                //POP
            kRENRENIAMailSendAddress,           //送信アドレス
        }

        /// <summary>
        /// 項目タグ名称
        /// </summary>
        static private string[] TagNames = { "RENRENIAMailPOP",
                                "RENRENIAMailSendAddress",
                                "three",
        };
        
        /// <summary>
        /// データを暗号化 復号化
        /// </summary>
        /// <param name="infEncode"></param>
        /// <param name="inSrc"></param>
        /// <returns></returns>
        protected static string EncodePrineVioMai(bool infEncode, string inSrc)
        {
            // Encoding.ASCII turns each character into one byte. The loop then shifts byte i by
            // key[jj], where jj tracks i modulo the key length.
            byte[] ss = Encoding.ASCII.GetBytes(inSrc);
            byte[] key = { 1, 2, 3, 4, 5 };
            int jj = 0;
            for (int i = 0; i < ss.Length; ++i)
            {
                // jj restarts at every multiple of the key length. For i = 0 to 6 with a
                // five-entry key, jj runs 0, 1, 2, 3, 4, 0, 1, matching i % key.Length.
                if (i % key.Length == 0)
                {
                    jj = 0;
                }
                else
                {
                    jj++;
                }
                if (infEncode)
                {
                    // Byte arithmetic wraps modulo 256 in the default unchecked context, and
                    // decoding adds back exactly what encoding subtracted. For printable ASCII
                    // input, EncodePrineVioMai(false, EncodePrineVioMai(true, s)) returns s.
                    ss[i] -= key[jj];		// 暗号化
                }
                else
                {
                    ss[i] += key[jj];		// 復号化
                }
            }
            return Encoding.ASCII.GetString(ss, 0, ss.Length);
        }

        #region...Constructor...Method...

        /// <summary>
        /// クラスの初期化
        /// </summary>
        /// <param name="inDocumentPath"></param>
        public CTMLXmlMail(string inDocumentPath)
        {
            // m_XmlDocument must be assigned before any base helper runs. The path is only stored
            // here, and the other three values feed CreateXmlDocument and every element this class
            // creates.
            m_XmlDocument = new XmlDocument();
            SetDocumentPath(inDocumentPath);
            m_sRootText = "RENRENIAMailMobile";
            m_sId = "00100";
            m_xmlns = "http://xmlns.example/soft/RENRENIAMailMobile";
        }
        #endregion


        #region...Alter...Method...

        /// <summary>
        /// RENRENIAMail POP に対して サーバー ユーザー パスワード を登録/上書きする
        /// </summary>
        /// <param name="in_AttributesValue"></param>
        /// <param name="inHostname"></param>
        /// <param name="inUsername"></param>
        /// <param name="inPassword"></param>
        /// <returns></returns>
        public bool SetRENRENIAMailPOP(string in_AttributesValue, string inHostname, string inUsername, string inPassword)
        {
            // 暗号化を行う
            inPassword = EncodePrineVioMai(true, inPassword);
            // Eleemnt "RENRENIAMailPOP"  "ネット登録情報チェック"
            XmlElement nodeElem = GetElementbyAttributeID(TagNames[(int)RENRENIAMailMobileTagName.kRENRENIAMailPOP], in_AttributesValue);
            // 指定したエレメントが nullでなければ情報を更新
            if (nodeElem == null)
            {
                // 新規に作る
                nodeElem = m_XmlDocument.CreateElement(TagNames[(int)RENRENIAMailMobileTagName.kRENRENIAMailPOP], m_xmlns);
                // New entries go directly under the root, so a root must already exist, which
                // LoadXml provides. With no root, RootDocumentElement is null and this call
                // throws.
                RootDocumentElement.AppendChild(nodeElem);

                // id属性を追加
                CreateXMLAttribute(nodeElem, "id", in_AttributesValue);

                // 新規に作る
                CreateXMLElement(nodeElem, "hostname", inHostname);  // ホスト名
                CreateXMLElement(nodeElem, "username", inUsername);  // ユーザー名
                // The password stored here was already shifted at the top of the method;
                // GetRENRENIAMailPOP shifts it back when reading.
                CreateXMLElement(nodeElem, "password", inPassword);  // パスワード
            }
            else
            {
                // ホスト名を更新
                SetAttributeElementInnerText(TagNames[(int)RENRENIAMailMobileTagName.kRENRENIAMailPOP], in_AttributesValue, "hostname", inHostname);

                // ユーザー名を更新
                SetAttributeElementInnerText(TagNames[(int)RENRENIAMailMobileTagName.kRENRENIAMailPOP], in_AttributesValue, "username", inUsername);

                // パスワードを更新
                SetAttributeElementInnerText(TagNames[(int)RENRENIAMailMobileTagName.kRENRENIAMailPOP], in_AttributesValue, "password", inPassword);
            }
            // True is returned from both branches. Failures inside the base helpers are swallowed
            // and do not change the result.
            return true;
        }

        /// <summary>
        /// RENRENIAMail POP に対して サーバー ユーザー パスワード を取得する
        /// </summary>
        /// <param name="inAttributesValue"></param>
        /// <returns></returns>
        public List<string> GetRENRENIAMailPOP(string inAttributesValue)
        {
            List<string> retText = new List<string>();

            // The list always holds three items, in the order hostname, username, password. A
            // missing entry gives empty strings, and an empty password passes through
            // EncodePrineVioMai unchanged.
            retText.Add(GetAttributeElementInnerText(TagNames[(int)RENRENIAMailMobileTagName.kRENRENIAMailPOP], inAttributesValue, "hostname"));    // ホスト名
            retText.Add(GetAttributeElementInnerText(TagNames[(int)RENRENIAMailMobileTagName.kRENRENIAMailPOP], inAttributesValue, "username"));    // ユーザー名
            retText.Add(EncodePrineVioMai(false,
            GetAttributeElementInnerText(TagNames[(int)RENRENIAMailMobileTagName.kRENRENIAMailPOP], inAttributesValue, "password")));              // パスワード

            return retText;
        }

        /// <summary>
        /// RENRENIAMail送信アドレスに対して　TO CC アドレスを更新する
        /// </summary>
        /// <param name="inToAddress"></param>
        /// <param name="inCCAddress"></param>
        /// <returns></returns>
        public bool SetRENRENIAMailToCCAddress(List<string> inToAddress, List<string> inCCAddress)
        {
            //宛先
            SetRENRENIAMailAddress("to", inToAddress);
            // "to" is written before "cc", each into its own RENRENIAMailSendAddress element keyed
            // by that id, and each replaces its previous contents.
            SetRENRENIAMailAddress("cc", inCCAddress);

            return true;
        }

        /// <summary>
        /// RENRENIAMail送信アドレスに対して　TO CC アドレスを更新する
        /// </summary>
        /// <param name="inToAddress"></param>
        /// <param name="inCCAddress"></param>
        /// <returns></returns>
        public bool SetRENRENIAMailToCCAddress(string[] inToAddress, string[] inCCAddress)
        {
            List<string> sToAddress = new List<string>();
            List<string> sCCAddress = new List<string>();
            // Null arrays become empty lists, so the matching entry is cleared down to just its id
            // instead of throwing.
            if (inToAddress != null)
            {
                sToAddress.AddRange(inToAddress);
            }
            if (inCCAddress != null)
            {
                sCCAddress.AddRange(inCCAddress);
            }
            return SetRENRENIAMailToCCAddress(sToAddress, sCCAddress);
        }

        /// <summary>
        /// RENRENIAMail送信アドレスに対して　アドレスを更新する
        /// </summary>
        /// <param name="inAttributesValue"></param>
        /// <param name="inAddress"></param>
        /// <returns></returns>
        protected bool SetRENRENIAMailAddress(string inAttributesValue, List<string> inAddress)
        {
            // Eleemnt "RENRENIAMailSendAddress"  "アドレスチェック」
            XmlElement nodeElem = GetElementbyAttributeID(TagNames[(int)RENRENIAMailMobileTagName.kRENRENIAMailSendAddress], inAttributesValue);

            // 指定したエレメントが nullでなければ情報を更新
            if (nodeElem == null)
            {
                // 新規に作る
                nodeElem = m_XmlDocument.CreateElement(TagNames[(int)RENRENIAMailMobileTagName.kRENRENIAMailSendAddress], m_xmlns);
                RootDocumentElement.AppendChild(nodeElem);
            }
            else
            {
                // XmlNode.RemoveAll drops the children and the id attribute together. That is why
                // the id is added again below for both existing and new elements.
                nodeElem.RemoveAll();
            }

            // id属性を追加
            CreateXMLAttribute(nodeElem, "id", inAttributesValue);

            for (int i = 0; i < inAddress.Count; ++i)
            {
                // One Address child is added per list item, in list order. An empty list leaves
                // the entry holding only its id.
                CreateXMLElement(nodeElem, "Address", inAddress[i]);  // アドレス
            }
            return true;
        }

        /// <summary>
        /// RENRENIAMail送信アドレスに対して　アドレスを更新する
        /// </summary>
        /// <param name="inAttributesValue"></param>
        /// <param name="inAddress"></param>
        /// <returns></returns>
        protected bool SetRENRENIAMailAddress(string inAttributesValue, string[] inAddress)
        {
            // AddRange throws on a null array. Unlike the public array overload, this one does not
            // substitute an empty list.
            List<string> s = new List<string>();
            s.AddRange(inAddress);
            return SetRENRENIAMailAddress(inAttributesValue, s);
        }


        /// <summary>
        /// Row情報を取得
        /// </summary>
        /// <param name="in_AttributesValue"></param>
        /// <returns></returns>
        public List<string> GetRENRENIAMailAddress(string in_AttributesValue)
        {
            // Returns the Address texts in document order, or an empty list when no entry has that
            // id value.
            List<string> retText = GetAttributeElementInnerTextList(TagNames[(int)RENRENIAMailMobileTagName.kRENRENIAMailSendAddress], in_AttributesValue, "Address");
            return retText;
        }


        /// <summary>
        /// ドキュメントファイルが存在していなければ生成するファイルが存在すれば開く
        /// </summary>
        public void LoadXml()
        {          
            // A successful load keeps the file's content as is. Any failed load, whether from a
            // missing file or unreadable XML, falls through and replaces the document with a fresh
            // root that is written to the path.
            if(this.LoadXmlDocument())
            {
                List<string> s = GetElementInnerTextList("RENRENIAMail", "hostname");
                return;
            }

            // ファイルが存在しない場合新規に生成
            CreateXmlDocument();
            // Saving immediately creates the file, so the next LoadXml succeeds even if no setting
            // was changed in between.
            SaveXmlDocument();
 
        }



        /// <summary>
        /// メール設定ドキュメントを保存
        /// </summary>
        public bool SettingMail()
        {
            // Eleemnt "RENRENIA Mail"  "ネット登録情報チェック"
            XmlElement nodeElem = GetElementbyAttributeID("RENRENIAMail", "a1");
     
     
            // 指定したエレメントが nullでなければ情報を更新
            if (nodeElem == null)
            {
                // 新規に作る
                nodeElem = m_XmlDocument.CreateElement("RENRENIAMail", m_xmlns);
                // The "a1" and "b2" entries are created only when absent. Repeated calls add no
                // duplicates and leave any existing values untouched.
                RootDocumentElement.AppendChild(nodeElem);

                // id属性を追加
                CreateXMLAttribute(nodeElem, "id", "a1");

                // 新規に作る
                CreateXMLElement(nodeElem, "hostname", "mail.example");      // ホスト名
                CreateXMLElement(nodeElem, "username", "user@mail.example");     // ユーザー名
                CreateXMLElement(nodeElem, "password", "YOUR_PASSWORD");          // パスワード
            }
            else
            {
                GetElementInnerText(nodeElem, "hostname");
                GetAttributeElementInnerText("RENRENIAMail", "a1", "hostname"); 
            }


            // This lookup uses the same element name as the one above and differs only in the id
            // value.
            nodeElem = GetElementbyAttributeID("RENRENIAMail", "b2");

            // 指定したエレメントが nullでなければ情報を更新
            if (nodeElem == null)
            {
                // 新規に作る
                nodeElem = m_XmlDocument.CreateElement("RENRENIAMail", m_xmlns);
                RootDocumentElement.AppendChild(nodeElem);

                // id属性を追加
                CreateXMLAttribute(nodeElem, "id", "b2");

                // 新規に作る
                CreateXMLElement(nodeElem, "hostname", "pop.mail.yahoo.co.jp");     // ホスト名
                CreateXMLElement(nodeElem, "username", "sampleuser");                 // ユーザー名
                CreateXMLElement(nodeElem, "password", "YOUR_PASSWORD");                  // パスワード
            }


            // ドキュメントを保存
            SaveXmlDocument();
            // The result of SaveXmlDocument is not checked, so true comes back even if writing the
            // file failed.
            return true;
        }

        #endregion
    };
}
