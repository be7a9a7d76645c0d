using System.Collections.Generic;
using System.Xml;

namespace BaseCampCommon
{
    /// <summary>The users who logged in to a client, oldest first: the client folder's UserInfo file (encrypted XML).</summary>
    public class UserInfoList : List<UserInfo>
    {
        public void LoadFromFile(string FilePath)
        {
            Clear();
            XmlElement oRoot = Encryption.LoadXml(FilePath);
            if (oRoot == null) return;
            foreach (XmlElement oNode in oRoot.SelectNodes("UserInfo"))
            {
                UserInfo oUser = new UserInfo();
                oUser.UserName = oNode.GetAttribute("UserName");
                oUser.Password = oNode.GetAttribute("Password");
                Add(oUser);
            }
        }
    }
}
