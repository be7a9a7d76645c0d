/*
 * Holds the records covered by one lock for the Lock class: Clone builds a new list of copied
 * entries, DelimitatedString joins each entry's own string, and UpdateLockID writes one lock ID
 * into every entry, which the Lock.ID setter calls when the ID changes.
 */
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace WeltaRiaEditor
{
    public class LockToRecordList : List<LockToRecord>
    {
        /// <summary>
        /// Clones the LockToRecordList
        /// </summary>
        /// <returns></returns>
        public LockToRecordList Clone()
        {
            LockToRecordList oNew = new LockToRecordList();
            foreach (LockToRecord oLockToRecord in this)
            {
                oNew.Add(oLockToRecord.Clone());
            }

            return oNew;
        }

        public string DelimitatedString()
        {
            System.Text.StringBuilder sbDelimitatedString = new System.Text.StringBuilder();
            foreach (LockToRecord oLockToRecord in this)
            {
                // The semicolon goes in only once text exists, so two entries give "a;b" and an
                // empty list gives an empty string.
                if (sbDelimitatedString.ToString().Length > 0)
                    sbDelimitatedString.Append(";");

                sbDelimitatedString.Append(oLockToRecord.DelimitatedString());
            }

            return sbDelimitatedString.ToString();
        }


        public void UpdateLockID(int ID)
        {
            foreach (LockToRecord oLockToRecord in this)
            {
                oLockToRecord.LockID = ID;
            }
        }
    }
}
