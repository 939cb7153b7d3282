/*
 * Holds three strings naming an enum member, the enum type of a value-check list and a member of
 * that list, set together by the constructor and each readable and replaceable afterwards through
 * its own property.
 */
namespace DRADEVIO.OpenAPISDK.BaseLayer.ParameterChk
{
    class TypeLstParameter
    {
        #region メンバー

        private string strMember;
        private string strType;
        private string strLstMember;

        #endregion

        /// <summary>
        /// コンストラクタ
        /// </summary>
        public TypeLstParameter(string strMember, string strType, string strLstMember)
        {
            // Arguments are stored as given, with no check, so null or empty strings pass through
            // to the properties.
            this.strMember = strMember;
            this.strType = strType;
            this.strLstMember = strLstMember;
        }

        /// <summary>
        /// Enum型のメンバ
        /// </summary>
        public string StrMember
        {
            get { return strMember; }
            set { strMember = value; }
        }

        /// <summary>
        /// 設定値検証リストのEnumの型
        /// </summary>
        public string StrType
        {
            get { return strType; }
            set { strType = value; }
        }

        /// <summary>
        /// 設定値検証リストのメンバ
        /// </summary>
        public string StrLstMember
        {
            get { return strLstMember; }
            set { strLstMember = value; }
        }

    }
}
