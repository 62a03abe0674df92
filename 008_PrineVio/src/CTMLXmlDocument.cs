/*
 * Wraps an XmlDocument kept in m_XmlDocument with helpers that create namespaced elements and
 * attributes, read and write element text, look up elements by their id attribute, and remove
 * elements. Text is selected by the parent element's name and, for some helpers, by any attribute
 * value on that parent. Most lookups scan GetElementsByTagName over the whole document and then
 * filter on the parent, so matches can sit at any depth. Neither constructor here creates
 * m_XmlDocument, so a derived class must assign it; SetDocumentPath must run before
 * LoadXmlDocument or SaveXmlDocument. Exceptions inside try blocks are swallowed and reported as
 * null, false or an empty result.
 */
using System.Collections.Generic;
using System.Linq;
using System.Xml;

namespace PrineVio
{
    /// <summary>
    /// Summary description for CTMLXmlDocument.
    /// </summary>
    public class CTMLXmlDocument
    {
        /// <summary>
        /// XMLドキュメントオブジェクト
        /// </summary>
        protected XmlDocument m_XmlDocument;

        /// <summary>
        /// XMLリーダー
        /// </summary>
        protected XmlReader m_Reader;


        /// <summary>
        /// XMLドキュメントファイルのパス
        /// </summary>
        protected string m_DocumentPath;


        /// <summary>
        /// 名前空間URI
        /// </summary>
        protected string m_xmlns;
        

        #region...Constructor...Method...

        /// <summary>
        /// クラスの初期化
        /// </summary>
        public CTMLXmlDocument()
        {
        }
        #endregion

        #region...Query...Method...

        #region...Elements...Read...Method...
        /// <summary>
        /// ドキュメントのルートエレメント
        /// </summary>
        public XmlElement RootDocumentElement
        {
            get
            {
                // Throws NullReferenceException if m_XmlDocument was never assigned, and returns
                // null while the document has no root element yet.
                return m_XmlDocument.DocumentElement;
            }
        }

        /// <summary>
        /// エレメントノードを指定して エレメント
        /// </summary>
        /// <param name="inNodeElement"></param>
        /// <param name="inlocalName"></param>
        /// <param name="inInnerText"></param>
        /// <returns></returns>
        public XmlElement CreateXMLElement(XmlElement inNodeElement, string inlocalName, string inInnerText)
        {
            XmlElement newElem = null;

            // Any exception is swallowed, such as a null inNodeElement or an invalid name. The
            // caller then gets null, or gets an element that exists but is unattached if only
            // AppendChild failed.
            try
            {
                // Giving the child the parent's prefix and m_xmlns keeps it in the document's
                // namespace. A child with no namespace under a default-namespace parent would be
                // saved with an empty xmlns declaration.
                newElem = m_XmlDocument.CreateElement(inNodeElement.Prefix, inlocalName, m_xmlns);
                newElem.InnerText = inInnerText;
                inNodeElement.AppendChild(newElem);
            }
            catch
            {
            }
            return newElem;
        }

        /// <summary>
        /// ルート要素に エレメントを追加する
        /// </summary>
        /// <param name="inlocalName"></param>
        /// <param name="inInnerText"></param>
        /// <returns></returns>
        public XmlElement CreateXMLElement(string inlocalName, string inInnerText)
        {
            XmlElement newElem = null;
            // DocumentElement is null before a root exists. rootElem.Prefix then throws inside the
            // try, and the method returns null.
            XmlElement rootElem = m_XmlDocument.DocumentElement;

            try
            {
                newElem = m_XmlDocument.CreateElement(rootElem.Prefix, inlocalName, m_xmlns);
                newElem.InnerText = inInnerText;
                rootElem.AppendChild(newElem);
            }
            catch
            {
            }
            return newElem;
        }

        /// <summary>
        /// エレメントノードを指定して 属性を追加する
        /// </summary>
        /// <param name="inNodeElement"></param>
        /// <param name="inName"></param>
        /// <param name="inValue"></param>
        /// <returns></returns>
        public XmlAttribute CreateXMLAttribute(XmlElement inNodeElement, string inName, string inValue)
        {
            XmlAttribute newAttr = null;

            try
            {
                // CreateAttribute with a bare name makes an attribute in no namespace, so the id
                // attribute has no prefix and is matched by its plain name "id" in the lookups
                // below.
                newAttr = m_XmlDocument.CreateAttribute(inName);
                newAttr.Value = inValue;
                // Attributes.Append removes any existing attribute with the same name before
                // adding this one, so setting "id" twice leaves a single id holding the newer
                // value.
                inNodeElement.Attributes.Append(newAttr);
            }
            catch
            {
            }
            return newAttr;
        }

        /// <summary>
        /// ルート要素に 属性を追加する
        /// </summary>
        /// <param name="inName"></param>
        /// <param name="inValue"></param>
        /// <returns></returns>
        public XmlAttribute CreateXMLAttribute(string inName, string inValue)
        {
            XmlAttribute newAttr = null;
            XmlElement rootElem = m_XmlDocument.DocumentElement;

            try
            {
                newAttr = m_XmlDocument.CreateAttribute(inName);
                newAttr.Value = inValue;
                // CreateXmlDocument uses this overload for the root id. Because Append replaces an
                // attribute with the same name, calling it again overwrites the root's id rather
                // than duplicating it.
                rootElem.Attributes.Append(newAttr);
            }
            catch
            {
            }
            return newAttr;
        }


        /// <summary>
        /// 一番最初に発見した指定したエレメントを返す
        /// </summary>
        /// <param name="inParetName"></param>
        /// <param name="inElementName"></param>
        /// <returns></returns>
        public XmlElement GetFirstElementByTagName(string inParetName, string inElementName)
        {
            XmlElement retElement = null;
            // GetElementsByTagName matches the qualified Name, including any prefix, and returns
            // elements in document order across the whole tree.
            foreach (XmlNode node in m_XmlDocument.GetElementsByTagName(inElementName))
            {
                // The root element's parent is the document node, not an element, so the root
                // itself never matches. Only elements whose direct parent has the qualified name
                // inParetName qualify.
                if (node.ParentNode.NodeType == XmlNodeType.Element &&
                    node.ParentNode.Name == inParetName)
                {
                    retElement = node as XmlElement;
                    // Stopping here makes the result the first match in document order; null is
                    // returned when no match exists.
                    break;
                }
            }
            return retElement;
        }


        /// <summary>
        /// 指定した要素および子孫要素に含まれているすべてのテキストを取得する
        /// </summary>
        /// <param name="inParetName"></param>
        /// <param name="inElementName"></param>
        /// <returns></returns>
        public string GetElementInnerText(string inParetName, string inElementName)
        {
            string retText = string.Empty;
            foreach (XmlNode node in m_XmlDocument.GetElementsByTagName(inElementName))
            {
                if (node.ParentNode.NodeType == XmlNodeType.Element &&
                    node.ParentNode.Name == inParetName)
                {
                    // There is no break, so when several matches exist the text of the last one in
                    // document order wins. With no match, the empty string is returned.
                    retText = node.InnerText;
                }
            }
            return retText;
        }

        /// <summary>
        /// 指定した要素および子孫要素に含まれているすべてのテキストを取得する
        /// </summary>
        /// <param name="inElement"></param>
        /// <param name="inElementName"></param>
        /// <returns></returns>
        public string GetElementInnerText(XmlElement inElement, string inElementName)
        {
            string retText = string.Empty;
            // The search covers every descendant of inElement at any depth, not only direct
            // children.
            foreach (XmlNode node in inElement.GetElementsByTagName(inElementName))
            {
                if (node.ParentNode.NodeType == XmlNodeType.Element)
                {
                    // Every descendant found under inElement has an element as its parent. The
                    // result is therefore the InnerText of the last match in document order, or
                    // empty when there is none.
                    retText = node.InnerText;
                }
            }
            return retText;
        }



        /// <summary>
        /// テキスト情報を取得 テキスト属性チェック付
        /// </summary>
        /// <param name="inParetName"></param>
        /// <param name="inAttributesValue"></param>
        /// <param name="inElementName"></param>
        /// <returns></returns>
        public string GetAttributeElementInnerText(string inParetName, string inAttributesValue, string inElementName)
        {
            string retText = string.Empty;
            foreach (XmlNode node in m_XmlDocument.GetElementsByTagName(inElementName))
            {
                if (node.ParentNode.NodeType == XmlNodeType.Element &&
                    node.ParentNode.Name == inParetName)
                {
                    // 属性の取得
                    XmlAttributeCollection attCol = node.ParentNode.Attributes;
                    for (int j = 0; j < attCol.Count; j++)
                    {
                        if (inAttributesValue == attCol.Item(j).Value)
                        {
                            // The loops do not break, so the last qualifying match in document
                            // order decides the result; with no match the empty string is
                            // returned.
                            retText = node.InnerText;
                        }
                    }
                }
            }
            return retText;
        }


        /// <summary>
        /// 指定した要素に含まれているすべてのテキストを取得する
        /// </summary>
        /// <param name="inParetName"></param>
        /// <param name="inElementName"></param>
        /// <returns></returns>
        public List<string> GetElementInnerTextList(string inParetName, string inElementName)
        {
            List<string> retListText = new List<string>();
            foreach (XmlNode node in m_XmlDocument.GetElementsByTagName(inElementName))
            {
                if (node.ParentNode.NodeType == XmlNodeType.Element &&
                    node.ParentNode.Name == inParetName)
                {
                    // Every match is collected in document order and duplicate texts are kept. The
                    // list is empty, never null, when nothing matches.
                    retListText.Add(node.InnerText);
                }
            }
            return retListText;
        }
        #endregion

        #endregion


        #region...Alter...Method...

        #region...Load...Save....Method...

        /// <summary>
        /// ドキュメントファイルのパスを設定する
        /// </summary>
        /// <param name="inDocumentPath"></param>
        public void SetDocumentPath(string inDocumentPath)
        {
            // Only stores the path; nothing is read or written until LoadXmlDocument or
            // SaveXmlDocument is called.
            m_DocumentPath = inDocumentPath;
        }

        /// <summary>
        /// XMLファイルをLoadします
        /// </summary>
        /// <returns></returns>
        public virtual bool LoadXmlDocument()
        {
            bool retBool = false;

            try
            {
                // A missing file, malformed XML or a null path throws, and this is reported as
                // false. CTMLXmlMail.LoadXml relies on that false to build a new document instead.
                m_XmlDocument.Load(m_DocumentPath);
                retBool = true;
            }
            catch
            {
            }
            return retBool;
        }


        /// <summary>
        /// XMLドキュメントを記入する
        /// </summary>
        public virtual bool SaveXmlDocument()
        {
            bool retBool = false;
            try
            {
                // Save writes the whole document to m_DocumentPath and overwrites an existing
                // file. Any I/O or path error is swallowed and returns false.
                m_XmlDocument.Save(m_DocumentPath);
                retBool = true;

            }
            catch
            {
            }
            return retBool;
        }

        /// <summary>
        /// XMLをリーダーからロードする
        /// </summary>
        /// <returns></returns>
        public virtual bool LoadSchemaXmlDocument()
        {
            bool retBool = false;
            // m_Reader must be assigned before this call. A null or failing reader throws inside
            // the try and yields false.
            try
            {
                // XMLドキュメントのロード
                m_XmlDocument.Load(m_Reader);
                retBool = true;
            }
            catch
            {
            }
            return retBool;
        }


        /// <summary>
        /// ユーザーID出す
        /// </summary>
        /// <param name="inElementName"></param>
        /// <param name="in_AttributesValue"></param>
        /// <returns></returns>
        public XmlElement GetElementbyAttributeID(string inElementName, string in_AttributesValue)
        {
            XmlElement retXmlElm = null;
            // The id lookup callers in CTMLXmlDoc and CTMLXmlMail treat a null result as "create a
            // new element", so this method decides between insert and update.
            XmlNodeList inXmlElmList = m_XmlDocument.GetElementsByTagName(inElementName);
            try
            {
                foreach (XmlNode inXmlElm in inXmlElmList)
                {
                    // 属性の取得
                    XmlAttributeCollection attCol = inXmlElm.Attributes;
                    for (int j = 0; j < attCol.Count; j++)
                    {
                        // The attribute name must be exactly "id"; a prefixed attribute such as
                        // x:id is not matched. The first element in document order with a matching
                        // id is returned at once, and null when none matches or the scan throws.
                        if (attCol.Item(j).Name == "id"
                            && in_AttributesValue == attCol.Item(j).Value)
                        {

                            retXmlElm = (System.Xml.XmlElement)inXmlElm;
                            return retXmlElm;
                        }
                    }
                }
            }
            catch
            {
            }
            return retXmlElm;
        }


        /// <summary>
        /// IDを取得する
        /// </summary>
        /// <param name="inElementName"></param>
        /// <returns></returns>
        public List<string> GetAttributeValueList(string inElementName)
        {
            List<string> listValue = new List<string>();
            string retStr;
            XmlNodeList inXmlElmList = m_XmlDocument.GetElementsByTagName(inElementName);
            try
            {
                // 属性の取得
                foreach (XmlNode inXmlElm in inXmlElmList)
                {
                    XmlAttributeCollection attCol = inXmlElm.Attributes;
                    for (int j = 0; j < attCol.Count; j++)
                    {
                        // Elements without an id attribute add nothing, so the list can be shorter
                        // than the number of elements with that name. Ids come back in document
                        // order.
                        if (attCol.Item(j).Name == "id")
                        {
                            retStr = attCol.Item(j).Value;
                            listValue.Add(retStr);
                        }
                    }
                }
            }
            catch
            {
            }
            return listValue;
        }

        /// <summary>
        /// ルート要素の属性値を取得する
        /// </summary>
        /// <returns></returns>
        public string GetRootAttributeValue()
        {
            XmlAttributeCollection attCol;
            string retStr = null;
            // Null is returned both when there is no root, because reading Attributes throws and
            // is caught, and when the root has no id attribute.
            XmlElement rootXmlElm = m_XmlDocument.DocumentElement;
            try
            {
                // 属性の取得
                attCol = rootXmlElm.Attributes;
                for (int j = 0; j < attCol.Count; j++)
                {
                    if (attCol.Item(j).Name == "id")
                    {
                        retStr = attCol.Item(j).Value;
                        break;
                    }
                }
            }
            catch
            {
            }
            return retStr;
        }

        /// <summary>
        /// ルート要素の属性値を変更する
        /// </summary>
        /// <param name="in_AttributesValue"></param>
        /// <returns></returns>
        public bool SetRootAttributeValue(string in_AttributesValue)
        {
            XmlAttributeCollection attCol;
            bool retBool = false;

            // ルート要素を取得
            XmlElement rootXmlElm = m_XmlDocument.DocumentElement;
            try
            {
                // 属性の取得
                attCol = rootXmlElm.Attributes;
                for (int j = 0; j < attCol.Count; j++)
                {
                    if (attCol.Item(j).Name == "id")
                    {
                        // Only an existing id is changed. If the root has no id, nothing is added
                        // and false is returned, so CreateXmlDocument's id must already be in
                        // place.
                        attCol.Item(j).Value = in_AttributesValue;
                        retBool = true;
                        break;
                    }
                }
            }
            catch
            {
            }
            return retBool;
        }



        /// <summary>
        /// テキスト情報を取得 テキスト属性チェック付
        /// </summary>
        /// <param name="inParentName"></param>
        /// <param name="inAttributesValue"></param>
        /// <param name="inElementName"></param>
        /// <returns></returns>
        public List<string> GetAttributeElementInnerTextList(string inParentName, string inAttributesValue, string inElementName)
        {
            List<string> retStr = new List<string>();
            foreach (XmlNode inXmlElm in m_XmlDocument.GetElementsByTagName(inElementName))
            {
                if (inXmlElm.ParentNode.NodeType == XmlNodeType.Element &&
                       inXmlElm.ParentNode.Name == inParentName)
                {
                    XmlAttributeCollection attCol = inXmlElm.ParentNode.Attributes;
                    string s;
                    for (int j = 0; j < attCol.Count; j++)
                    {
                        s = attCol.Item(j).Value;
                        // Every attribute of the parent is compared and there is no break. For
                        // example, a parent with id="to" and kind="to" adds the same child text
                        // twice.
                        if (inAttributesValue == s)
                        {
                            retStr.Add(inXmlElm.InnerText);
                        }
                    }
                }
            }
            return retStr;
        }


        /// <summary>
        /// テキスト情報を登録
        /// </summary>
        /// <param name="inParentName"></param>
        /// <param name="inElementName"></param>
        /// <param name="inText"></param>
        public void SetElementInnerText(string inParentName, string inElementName, string inText)
        {
            foreach (XmlNode inXmlElm in m_XmlDocument.GetElementsByTagName(inElementName))
            {
                if (inXmlElm.ParentNode.NodeType == XmlNodeType.Element &&
                    inXmlElm.ParentNode.Name == inParentName)
                {
                    // Every match across the document is overwritten, not just the first. Setting
                    // InnerText replaces the element's children with a single text node.
                    inXmlElm.InnerText = inText;
                }
            }
        }

        /// <summary>
        /// テキスト情報を登録 テキスト属性チェック付
        /// </summary>
        /// <param name="inParetName"></param>
        /// <param name="inAttributesValue"></param>
        /// <param name="inElementName"></param>
        /// <param name="inText"></param>
        public void SetAttributeElementInnerText(string inParetName, string inAttributesValue, string inElementName, string inText)
        {
            foreach (XmlNode inXmlElm in m_XmlDocument.GetElementsByTagName(inElementName))
            {
                if (inXmlElm.ParentNode.NodeType == XmlNodeType.Element &&
                       inXmlElm.ParentNode.Name == inParetName)
                {
                    XmlAttributeCollection attCol = inXmlElm.ParentNode.Attributes;
                    for (int j = 0; j < attCol.Count; j++)
                    {
                        // Any attribute value of the parent can match, and every qualifying
                        // element receives inText. Existing POP entries in CTMLXmlMail are updated
                        // this way.
                        if (inAttributesValue == attCol.Item(j).Value)
                        {
                            inXmlElm.InnerText = inText;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// レコードを削除する
        /// </summary>
        /// <param name="inParentName"></param>
        /// <param name="inElementName"></param>
        public void RemoveElement(string inParentName, string inElementName)
        {
            // ToList takes a snapshot first. GetElementsByTagName returns a live list, so removing
            // nodes while enumerating it directly would shift the list under the loop.
            foreach (XmlNode inXmlElm in m_XmlDocument.GetElementsByTagName(inElementName).Cast<XmlNode>().ToList())
            {
                if (inXmlElm.ParentNode.NodeType == XmlNodeType.Element &&
                    inXmlElm.ParentNode.Name == inParentName)
                {
                    // The node is removed from its own parent together with its whole subtree, so
                    // matches at any depth are deleted.
                    inXmlElm.ParentNode.RemoveChild(inXmlElm);
                }
            }
        }



        /// <summary>
        /// 要素を削除する
        /// </summary>
        /// <returns></returns>
        public void DeleteRootChildrenElement()
        {
            XmlElement inElement = m_XmlDocument.DocumentElement;
            // Removing FirstChild until none remain clears every child node, including text and
            // comments. Unlike XmlNode.RemoveAll, the root's attributes stay. A missing root
            // throws NullReferenceException.
            while (inElement.FirstChild != null)
            {
                inElement.RemoveChild(inElement.FirstChild);
            }
        }

        /// <summary>
        /// 要素を削除する
        /// </summary>
        /// <returns></returns>
        public void DeleteRootChildElement(string inDelElementName)
        {
            XmlElement inElement = m_XmlDocument.DocumentElement;
            // The string indexer returns the first direct child element with that qualified name.
            // Each pass removes one such child, and the loop ends when none remain; deeper
            // descendants are untouched.
            while (inElement[inDelElementName] != null)
            {
                if (inElement[inDelElementName].Name == inDelElementName)
                {
                    inElement.RemoveChild(inElement[inDelElementName]);
                }
            }
        }

        /// <summary>
        /// 指定した要素エレメントは情報が登録されているか 
        /// </summary>
        /// <param name="inParentElement"></param>
        /// <param name="inInnerText"></param>
        /// <returns></returns>
        public bool IsChildNodesInnerText(XmlElement inParentElement, string inInnerText)
        {
            bool bRetVal = false;
            try
            {
                // 子ノードエレメントをチェック
                foreach (XmlNode inNode in inParentElement.ChildNodes)
                {
                    // Each child's InnerText is compared, not its name, and all child node types
                    // are included. A null parent throws inside the try and gives false.
                    if (inInnerText == inNode.InnerText)
                    {
                        // あった
                        bRetVal = true;
                        break;
                    }
                }
            }
            catch
            {
            }
            return bRetVal;
        }


        /// <summary>
        /// 指定した要素エレメントは情報が登録されているか 
        /// </summary>
        /// <param name="inElementName"></param>
        /// <param name="inInnerText"></param>
        /// <returns></returns>
        public bool IsNodesInnerText(string inElementName, string inInnerText)
        {

            bool bRetVal = false;
            try
            {
                foreach (XmlNode inNode in m_XmlDocument.GetElementsByTagName(inElementName))
                {
                    // Any element with that name anywhere in the document can match, except the
                    // root, whose parent is the document node. The first equal text ends the
                    // search with true.
                    if (inNode.ParentNode.NodeType == XmlNodeType.Element
                        && inInnerText == inNode.InnerText)
                    {
                        // あった
                        bRetVal = true;
                        break;
                    }
                }
            }
            catch
            {
            }
            return bRetVal;
        }


        #endregion

        #endregion
    };
}
