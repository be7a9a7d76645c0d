/*
 * Holds release records, each giving a PK version, a brand ID, a transformation flag and a release
 * date, plus a list type that can be searched by PK version.
 */
using System;
using System.Collections.Generic;

namespace TormeVex.Brands
{
    public class TransformationPKInfoList : List<TransformationPKInfo>
    {
        #region Constructors
        #endregion

        #region Properties
        #endregion

        #region Methods

        /// <summary>
        /// Scans the entries in list order and returns true at the first one whose PKVersion equals
        /// the argument. It returns false for an empty list, and duplicate versions make no
        /// difference.
        /// </summary>
        public bool ContainsPKVersion(int PKVersionID)
        {
            foreach (TransformationPKInfo oNextTransformationPKInfo in this)
            {
                if (oNextTransformationPKInfo.PKVersion == PKVersionID)
                {
                    return true;
                }
            }

            return false;
        }

        #endregion


    }

    public class TransformationPKInfo
    {
        #region Constructors
        #endregion

        #region Properties

        public int PKVersion { get; set; }
        public int BrandID { get; set; }
        public bool IsTransformationRelease { get; set; }
        public DateTime DateReleased { get; set; }
        #endregion

        #region Methods
        #endregion
    }
}
