/*
 * Holds window sizes, splitter positions, layout choices and a few display flags for several of
 * the application's forms, and keeps them in one XML file in the folder of the path given to the
 * constructor. A caller constructs it, calls Load to overlay the file's values on the defaults,
 * reads and sets the properties while the forms run, and calls Save to write them back. Every
 * setter feeds one shared change flag, and Save does nothing unless that flag is set. Which form
 * sections Save writes is decided by the Has flags, which Load derives from the values it read.
 */
using System;
using System.Drawing;
using System.Xml;
using System.Globalization;

using TormeVex;

namespace WeltaRia
{
    /// <summary>
    /// Stores and loads the application properties
    /// </summary>
    public class ApplicationPrefs
    {
        /// <summary>
        /// These numbers are what the file stores in DECDefaultAcceptAction, written and read back
        /// as integers, so changing them would change what existing files mean. AcceptCopy takes 3
        /// from its position after AcceptNew.
        /// </summary>
        public enum DECAcceptActions
        {
            Unknown = 0,
            AcceptClose = 1,
            AcceptNew = 2,
            AcceptCopy
        } 

        /// <summary>
        /// Stored as its integer in the DEC section's DECLayout element. Save looks at two of these
        /// values: StepConfigurator cuts the DEC section down to the side widths, and
        /// CombinedProductSelectionAndDEC adds the combined pane sizes and flags.
        /// </summary>
        public enum DECFormLayouts
        {
            Unknown = 0,
            ClassicTabs = 1,
            ClassicTree = 2,
            Graphical = 3,
            CombinedProductSelectionAndDEC = 4,
            StepConfigurator = 5
        }

        #region Constants
        /// <summary>
        /// These element names are shared by Load and Save for values inside the DEC section. Every
        /// other element name is written as a literal in both methods, so a renamed element has to
        /// be changed in both places to round-trip.
        /// </summary>
        private const string ELEMENT_NAME_SHOW_SIMPLE_UNIT_DIMENSIONS = "ShowSimpleUnitDims";
        private const string ELEMENT_NAME_COMBINED_DRAWING_HEIGHT = "CombinedDrawingHeight";
        private const string ELEMENT_NAME_COMBINED_ANSWERS_HEIGHT = "CombinedAnswersHeight";
        private const string ELEMENT_NAME_COMBINED_TABS_HEIGHT = "CombinedTabsHeight";
        private const string ELEMENT_NAME_COMBINED_DISPLAY_TABS = "CombinedDisplayTabs";
        private const string ELEMENT_NAME_COMBINED_LEFT_SIDE_WIDTH = "CombinedLeftSideWidth";
        private const string ELEMENT_NAME_COMBINED_RIGHT_SIDE_WIDTH = "CombinedRightSideWidth";
        private const string ELEMENT_NAME_PRESERVE_CONFIGURATOR_SIZE = "PreserveConfiguratorSize";
        private const string ELEMENT_NAME_HIDE_PREFERENCES_THAT_DO_NOT_APPLY = "HideInapplicablePreferences";
        /// <summary>
        /// Name of the preferences file, joined to the folder taken from the constructor's path.
        /// </summary>
        private const string FILENAME = "PProperties.xml";
        #endregion Constants

        #region Fields
        /// <summary>
        /// The form sizes are System.Drawing.Size structs held as fields, so Load can set Width and
        /// Height on them in place. Through the properties, which return copies, such an assignment
        /// would not compile.
        /// </summary>
        private System.Drawing.Size m_szDEC;
        private System.Drawing.Size m_szWrap;
        /// <summary>
        /// Splitter positions of the DEC form. Save writes them in the DEC section unless the
        /// layout is StepConfigurator.
        /// </summary>
        private int m_nDECVSplitPos;
        private int m_nDECHSplitPos;
        private int m_nWrapVSplitPos;
        /// <summary>
        /// Stored in the file under the element name VSplitter2New, not VSplitter2.
        /// </summary>
        private int m_nDECVSplitPos2;
        private int m_nDECHSplitPos2;
        /// <summary>
        /// Reset to Unknown by Load before the file is read. It decides both HasStepSettings and
        /// which DEC elements Save writes.
        /// </summary>
        private DECFormLayouts m_eDECLayout;
        private DECAcceptActions m_eDECDefaultAction;
        private bool m_DECMaximized;
        private bool m_WrapMaximized;
        private bool m_bUpdatePreferencesOnAccept;
        private string m_sRootDir; // Folder in which our "PProperties.xml" property file resides
        /// <summary>
        /// The full file path, fixed in the constructor and used by both Load and Save, so the file
        /// location does not change after construction.
        /// </summary>
        private string m_sFullPath;
        /// <summary>
        /// The single change flag behind every setter. Save writes only while it is true, and both
        /// Load and Save clear it.
        /// </summary>
        private bool m_AnyChanged;
        /// <summary>
        /// Section flags: Save writes the Wrap, DEC, Add and room configurator sections only when
        /// the matching flag is true. Load resets all of them and then recomputes them.
        /// </summary>
        private bool m_HasWrapSettings;
        private bool m_HasDECSettings;

        private bool m_HasAddSettings;


        private bool m_HasRoomCfgSettings;

        /// <summary>
        /// Further splitter positions of the DEC form. Load sets them through the public
        /// properties, and Save writes them only for layouts other than StepConfigurator.
        /// </summary>
        private int m_nSplitterLimitsPos;
        private int m_nSplitterQuestionsPos;
        private int m_nSplitterTopPos;
        private int m_nSplitterRenderControlPos;
        private int m_nSplitterContainerLimitsPos;
        private int m_nSplitterContainerTopPos;
        /// <summary>
        /// Starts true in the constructor and is not reset by Load, so it keeps its earlier value
        /// when the file lacks the element.
        /// </summary>
        private bool m_bShowSimpleUnitDimensions;

        /// <summary>
        /// Room configurator form state, kept in the RoomConfigurator section.
        /// </summary>
        private System.Drawing.Size m_szRoomCfg;
        private int m_iRoomCfgHSplitPos;
        private int m_iRoomCfgVTopSplitPos;
        private int m_iRoomCfgVBottomSplitPos;
        private bool m_RoomCfgMaximized;

        /// <summary>
        /// Add form state, kept in the AddForm section, where the split position is the element
        /// named Splitter.
        /// </summary>
        private System.Drawing.Size m_szAdd;
        private int m_iAddSplitPos;
        private bool m_AddMaximized;

        /// <summary>
        /// Stacking-rules form state. Its Has flag is an auto-property rather than a field.
        /// </summary>
        private System.Drawing.Size m_szSideBySideStackingRulesFormSize;
        private bool m_bSideBySideStackingRulesFormMaximized;

        /// <summary>
        /// Combined-layout pane measures as doubles. The constructor leaves them at the field
        /// default 0.0 and Load does not reset them, so elements absent from the file keep earlier
        /// values.
        /// </summary>
        private double m_dCombinedDrawingHeight;
        private double m_dCombinedAnswersHeight;
        private double m_dCombinedTabsHeight;
        private bool m_bCombinedDisplayTabs;
        private double m_dCombinedLeftSideWidth;
        private double m_dCombinedRightSideWidth;

        /// <summary>
        /// PreserveConfiguratorSize is false until Load, which sets it to true before reading.
        /// HidePreferencesThatDoNotApply starts true in the constructor and Load does not reset it.
        /// </summary>
        private bool m_bPreserveConfiguratorSize;
        private bool m_bHidePreferencesThatDoNotApply;
        #endregion Fields

        #region Initialization
        /// <summary>
        /// rootDir is expected to be a file path, typically the program's own path; the preferences
        /// file then lives beside it. Combined sizes and the PreserveConfiguratorSize value that
        /// Load sets are not initialized here.
        /// </summary>
        public ApplicationPrefs(string rootDir)
        {
            // The path is first stored whole and then trimmed in place to its folder.
            m_sRootDir = rootDir;
            // Keeps everything before the last directory separator, so the preferences file sits in the
            // folder that contains rootDir. A rootDir with no separator makes LastIndexOf return
            // -1 and Substring throw, so the caller must pass a path with at least one separator.
            m_sRootDir = m_sRootDir.Substring(0, m_sRootDir.LastIndexOf(System.IO.Path.DirectorySeparatorChar));
            // Example, with a backslash separator: for rootDir "data\app\prog.exe" the folder is
            // "data\app" and the file is "data\app\PProperties.xml". A rootDir ending in a
            // separator, such as "data\app\", keeps "data\app", while "data\app" without one gives
            // "data".
            m_sFullPath = System.IO.Path.Combine(m_sRootDir, FILENAME);
            // Every size and splitter position starts at zero. After Load, a zero width counts as
            // no saved state for a section unless its form was maximized.
            m_szDEC = new Size(0, 0);
            m_szWrap = new Size(0, 0);
            m_nDECVSplitPos = 0;
            m_nDECHSplitPos = 0;
            m_nWrapVSplitPos = 0;
            m_nDECHSplitPos2 = 0;
            m_nDECVSplitPos2 = 0;
            // Layout and accept action start as Unknown (0), the same values Load resets them to.
            m_eDECLayout = DECFormLayouts.Unknown;
            m_DECMaximized = false;
            m_eDECDefaultAction = DECAcceptActions.Unknown;
            m_nSplitterLimitsPos = 0;
            m_nSplitterQuestionsPos = 0;
            m_nSplitterTopPos = 0;
            m_nSplitterRenderControlPos = 0;
            m_nSplitterContainerLimitsPos = 0;
            m_nSplitterContainerTopPos = 0;
            // Simple unit dimensions default to shown and are kept when the file does not contain
            // that element.
            m_bShowSimpleUnitDimensions = true;
            m_szRoomCfg = new Size(0, 0);
            m_iRoomCfgHSplitPos = 0;
            m_iRoomCfgVTopSplitPos = 0;
            m_iRoomCfgVBottomSplitPos = 0;
            m_RoomCfgMaximized = false;
            m_szAdd = new Size(0, 0);
            m_iAddSplitPos = 0;
            m_AddMaximized = false;
            // UpdatePreferencesOnAccept starts false. Load reads it back through its setter when
            // the file has it.
            m_bUpdatePreferencesOnAccept = false;
            // Starts true, and Save writes it only for the combined layout, so every other layout
            // keeps this default on each new instance.
            m_bHidePreferencesThatDoNotApply = true;
        }
        #endregion Initialization

        #region Properties
        /// <summary>
        /// Written to the file only when the DEC section is written and the layout is not
        /// StepConfigurator.
        /// </summary>
        public bool UpdatePreferencesOnAccept
        {
            get { return m_bUpdatePreferencesOnAccept; }
            // Each setter marks the preferences changed only when the new value differs, so
            // assigning the same value again does not cause a write on Save.
            set { m_AnyChanged |= (m_bUpdatePreferencesOnAccept != value); m_bUpdatePreferencesOnAccept = value; }
        }

        /// <summary>
        /// Save writes the AddForm section only while this is true. Load replaces whatever was set
        /// here with a value derived from the file.
        /// </summary>
        public bool HasAddFormSettings
        {
            get { return m_HasAddSettings; }
            // Setting this flag does not mark the preferences changed; it only decides whether
            // Save writes the AddForm section.
            set { m_HasAddSettings = value; }
        }

        /// <summary>
        /// Controls the Wrap section in Save the same way, and Load overwrites it.
        /// </summary>
        public bool HasWrapFormSettings
        {
            get { return m_HasWrapSettings; }
            set { m_HasWrapSettings = value; }
        }

        /// <summary>
        /// Controls the whole DEC section. While it is false, none of the DEC values are written,
        /// including the layout, splitter positions and display flags.
        /// </summary>
        public bool HasDECFormSettings
        {
            get { return m_HasDECSettings; }
            set { m_HasDECSettings = value; }
        }

        /// <summary>
        /// Save does not read this flag. Load sets it from the layout, so setting DECLayout later
        /// does not change it until the next Load.
        /// </summary>
        public bool HasStepSettings
        {
            get;
            set;
        }

        /// <summary>
        /// Controls the RoomConfigurator section in Save, and Load overwrites it.
        /// </summary>
        public bool HasRoomConfiguratorSettings
        {
            get { return m_HasRoomCfgSettings; }
            set { m_HasRoomCfgSettings = value; }
        }

        /// <summary>
        /// Size.Equals compares width and height, so a change in either marks the preferences
        /// changed. Load counts the section as present by width alone, so a width of 0 with a
        /// nonzero height is dropped unless the form is maximized.
        /// </summary>
        public System.Drawing.Size AddFormSize
        {
            get { return m_szAdd; }
            set { m_AnyChanged |= (!m_szAdd.Equals(value)); m_szAdd = value; }
        }

        /// <summary>
        /// Stored as the AddForm section's Splitter element.
        /// </summary>
        public int AddFormSplitPosition
        {
            get { return m_iAddSplitPos; }
            set { m_AnyChanged |= (m_iAddSplitPos != value); m_iAddSplitPos = value; }
        }

        /// <summary>
        /// A maximized Add form keeps its section even when its width is 0.
        /// </summary>
        public bool AddFormMaximized
        {
            get { return m_AddMaximized; }
            set { m_AnyChanged |= (m_AddMaximized != value); m_AddMaximized = value; }
        }

        /// <summary>
        /// Being maximized is enough for Load to treat the DEC section as present.
        /// </summary>
        public bool DECMaximized
        {
            get { return m_DECMaximized; }
            set { m_AnyChanged |= (m_DECMaximized != value); m_DECMaximized = value; }
        }

        public bool WrapMaximized
        {
            get { return m_WrapMaximized; }
            set { m_AnyChanged |= (m_WrapMaximized != value); m_WrapMaximized = value; }
        }

        /// <summary>
        /// A nonzero width is what makes Load treat the DEC section as present.
        /// </summary>
        public System.Drawing.Size DECSize
        {
            get { return m_szDEC; }
            set { m_AnyChanged |= (!m_szDEC.Equals(value)); m_szDEC = value; }
        }

        /// <summary>
        /// A nonzero width, or the maximized state, makes Load treat the Wrap section as present.
        /// </summary>
        public System.Drawing.Size WrapSize
        {
            get { return m_szWrap; }
            set { m_AnyChanged |= (!m_szWrap.Equals(value)); m_szWrap = value; }
        }

        /// <summary>
        /// Left out of the file for the StepConfigurator layout, like the other DEC splitters.
        /// </summary>
        public int DECVSplitPosition
        {
            get { return m_nDECVSplitPos; }
            set { m_AnyChanged |= (m_nDECVSplitPos != value); m_nDECVSplitPos = value; }
        }

        /// <summary>
        /// Stored as the Wrap section's VSplitter element.
        /// </summary>
        public int WrapVSplitPosition
        {
            get { return m_nWrapVSplitPos; }
            set { m_AnyChanged |= (m_nWrapVSplitPos != value); m_nWrapVSplitPos = value; }
        }

        /// <summary>
        /// Stored as the DEC section's HSplitter element and left out for StepConfigurator.
        /// </summary>
        public int DECHSplitPosition
        {
            get { return m_nDECHSplitPos; }
            set { m_AnyChanged |= (m_nDECHSplitPos != value); m_nDECHSplitPos = value; }
        }

        /// <summary>
        /// Example: with 100 stored, setting 102 is ignored and the getter still returns 100.
        /// Setting 104 next is compared with 100, so it is stored and marks the preferences
        /// changed. Load writes the field directly, without this threshold.
        /// </summary>
        public int DECHSplitPosition2
        {
            get { return m_nDECHSplitPos2; }
            set
            {
                // Do not save the H2 unless it has changed by more than a small threshhold
                if (Math.Abs(m_nDECHSplitPos2 - value) > 2)
                {
                    m_AnyChanged = true;
                    m_nDECHSplitPos2 = value;
                }
            }
        }

        /// <summary>
        /// Example: with 200 stored, setting 204 is ignored because a difference of 4 is not above
        /// 4, while 205 is stored and marks the preferences changed.
        /// </summary>
        public int DECVSplitPosition2
        {
            get { return m_nDECVSplitPos2; }
            set
            {
                // Do not save the V2 unless it has changed by more than a small threshhold
                if (Math.Abs(m_nDECVSplitPos2 - value) > 4)
                {
                    m_AnyChanged = true;
                    m_nDECVSplitPos2 = value;
                }
            }
        }

        /// <summary>
        /// Besides the change flag, the layout decides which DEC elements Save writes.
        /// HasStepSettings follows it only when Load runs.
        /// </summary>
        public DECFormLayouts DECLayout
        {
            get { return m_eDECLayout; }
            set
            {
                // Enum values compare by their numeric value, so assigning the same layout again
                // leaves the change flag as it was.
                if (m_eDECLayout != value)
                {
                    m_eDECLayout = value;
                    m_AnyChanged = true;
                }
            }
        }

        /// <summary>
        /// Written as an integer only for layouts other than StepConfigurator. With that layout the
        /// file keeps no accept action, so Load leaves it at Unknown.
        /// </summary>
        public DECAcceptActions DECDefaultAcceptAction
        {
            get { return m_eDECDefaultAction; }
            set
            {
                if (m_eDECDefaultAction != value )
                {
                    m_eDECDefaultAction = value;
                    m_AnyChanged = true;
                }
            }
        }

        /// <summary>
        /// This and the following splitter positions are saved only when the DEC section is written
        /// and the layout is not StepConfigurator.
        /// </summary>
        public int SplitterLimitsPos
        {
            get { return m_nSplitterLimitsPos; }
            set { m_AnyChanged |= (m_nSplitterLimitsPos != value); m_nSplitterLimitsPos = value; }
        }
        /// <summary>
        /// Stored under the element name SplitterQuestionsPos and read back through this setter.
        /// </summary>
        public int SplitterQuestionsPos
        {
            get { return m_nSplitterQuestionsPos; }
            set { m_AnyChanged |= (m_nSplitterQuestionsPos != value); m_nSplitterQuestionsPos = value; }
        }
        /// <summary>
        /// Stored as SplitterTopPos in the DEC section.
        /// </summary>
        public int SplitterTopPos
        {
            get { return m_nSplitterTopPos; }
            set { m_AnyChanged |= (m_nSplitterTopPos != value); m_nSplitterTopPos = value; }
        }

        /// <summary>
        /// Stored as SplitterRenderControlPos. Load compares it with the current value, so
        /// re-reading an equal number changes nothing.
        /// </summary>
        public int SplitterRenderControlPos
        {
            get { return m_nSplitterRenderControlPos; }
            set { m_AnyChanged |= (m_nSplitterRenderControlPos != value); m_nSplitterRenderControlPos = value; }
        }
        /// <summary>
        /// Stored as SplitterContainerLimitsPos in the DEC section.
        /// </summary>
        public int SplitterContainerLimitsPos
        {
            get { return m_nSplitterContainerLimitsPos; }
            set { m_AnyChanged |= (m_nSplitterContainerLimitsPos != value); m_nSplitterContainerLimitsPos = value; }
        }
        /// <summary>
        /// Stored as SplitterContainerTopPos. Save writes it before SplitterContainerLimitsPos, but
        /// Load does not depend on element order.
        /// </summary>
        public int SplitterContainerTopPos
        {
            get { return m_nSplitterContainerTopPos; }
            set { m_AnyChanged |= (m_nSplitterContainerTopPos != value); m_nSplitterContainerTopPos = value; }
        }

        /// <summary>
        /// Written only for the CombinedProductSelectionAndDEC layout. With any other layout the
        /// file leaves it out and the in-memory value remains after Load.
        /// </summary>
        public double CombinedDrawingHeight
        {
            get { return m_dCombinedDrawingHeight; }
            set
            {
                // This is an exact double comparison: any difference at all, however small, marks
                // the preferences changed.
                if (m_dCombinedDrawingHeight != value)
                {
                    m_AnyChanged = true;
                    m_dCombinedDrawingHeight = value;
                }
            }
        }

        /// <summary>
        /// Same storage rule as CombinedDrawingHeight: written for the combined layout only.
        /// </summary>
        public double CombinedAnswersHeight
        {
            get { return m_dCombinedAnswersHeight; }
            set
            {
                if (m_dCombinedAnswersHeight != value)
                {
                    m_AnyChanged = true;
                    m_dCombinedAnswersHeight = value;
                }
            }
        }

        /// <summary>
        /// Also saved only for the combined layout, formatted with the invariant culture.
        /// </summary>
        public double CombinedTabsHeight
        {
            get { return m_dCombinedTabsHeight; }
            set
            {
                if (m_dCombinedTabsHeight != value)
                {
                    m_AnyChanged = true;
                    m_dCombinedTabsHeight = value;
                }
            }
        }

        /// <summary>
        /// Kept in the file as CombinedDisplayTabs and written only for the combined layout, with
        /// bool.ToString.
        /// </summary>
        public bool CombinedShowTabs
        {
            get { return m_bCombinedDisplayTabs; }
            set
            {
                if (m_bCombinedDisplayTabs != value)
                {
                    m_AnyChanged = true;
                    m_bCombinedDisplayTabs = value;
                }
            }
        }

        /// <summary>
        /// Unlike the heights, both side widths are written for the StepConfigurator layout as well
        /// as the combined layout.
        /// </summary>
        public double CombinedLeftSideWidth
        {
            get { return m_dCombinedLeftSideWidth; }
            set
            {
                if (m_dCombinedLeftSideWidth != value)
                {
                    m_AnyChanged = true;
                    m_dCombinedLeftSideWidth = value;
                }
            }
        }

        /// <summary>
        /// Written alongside the left width under the same two layouts.
        /// </summary>
        public double CombinedRightSideWidth
        {
            get { return m_dCombinedRightSideWidth; }
            set
            {
                if (m_dCombinedRightSideWidth != value)
                {
                    m_AnyChanged = true;
                    m_dCombinedRightSideWidth = value;
                }
            }
        }

        /// <summary>
        /// Before the first Load the field is false. Load makes it true unless the file holds the
        /// element with False.
        /// </summary>
        public bool PreserveConfiguratorSize
        {
            get { return m_bPreserveConfiguratorSize; }
            set
            {
                if (m_bPreserveConfiguratorSize != value)
                {
                    m_AnyChanged = true;
                    m_bPreserveConfiguratorSize = value;
                }
            }
        }

        /// <summary>
        /// Saved in the DEC section for every layout except StepConfigurator.
        /// </summary>
        public bool ShowSimpleUnitDimensions
        {
            get { return m_bShowSimpleUnitDimensions; }
            set { m_AnyChanged |= (m_bShowSimpleUnitDimensions != value); m_bShowSimpleUnitDimensions = value; }
        }

        /// <summary>
        /// A nonzero width, or the maximized flag, is what makes Load keep the RoomConfigurator
        /// section.
        /// </summary>
        public System.Drawing.Size RoomConfiguratorSize
        {
            get { return m_szRoomCfg; }
            set { m_AnyChanged |= (!m_szRoomCfg.Equals(value)); m_szRoomCfg = value; }
        }
        /// <summary>
        /// Stored as HSplitter in the RoomConfigurator section.
        /// </summary>
        public int RoomConfiguratorHSplitterPos
        {
            get { return m_iRoomCfgHSplitPos; }
            set { m_AnyChanged |= (m_iRoomCfgHSplitPos != value); m_iRoomCfgHSplitPos = value; }
        }

        /// <summary>
        /// Stored as VTopSplitter in the RoomConfigurator section.
        /// </summary>
        public int RoomConfiguratorVTopSplitterPos
        {
            get { return m_iRoomCfgVTopSplitPos; }
            set { m_AnyChanged |= (m_iRoomCfgVTopSplitPos != value); m_iRoomCfgVTopSplitPos = value; }
        }
        /// <summary>
        /// Stored as VBottomSplitter in the RoomConfigurator section.
        /// </summary>
        public int RoomConfiguratorVBottomSplitterPos
        {
            get { return m_iRoomCfgVBottomSplitPos; }
            set { m_AnyChanged |= (m_iRoomCfgVBottomSplitPos != value); m_iRoomCfgVBottomSplitPos = value; }
        }
        /// <summary>
        /// A maximized room configurator keeps its section even with a width of 0.
        /// </summary>
        public bool RoomConfiguratorMaximized
        {
            get { return m_RoomCfgMaximized; }
            set { m_AnyChanged |= (m_RoomCfgMaximized != value); m_RoomCfgMaximized = value; }
        }

        /// <summary>
        /// Controls the SideBySideStackingRulesForm section in Save. Load resets it and derives it
        /// from the width and maximized state it read.
        /// </summary>
        public bool HasSideBySideStackingRulesFormSettings
        {
            get;
            set;
        }

        /// <summary>
        /// Compared with Size.Equals, so a change in either dimension marks the preferences
        /// changed.
        /// </summary>
        public System.Drawing.Size SideBySideStackingRulesFormSize
        {
            get { return m_szSideBySideStackingRulesFormSize; }
            set { m_AnyChanged |= (!m_szSideBySideStackingRulesFormSize.Equals(value)); m_szSideBySideStackingRulesFormSize = value; }
        }

        /// <summary>
        /// Stored as Maximized in the SideBySideStackingRulesForm section, and enough on its own
        /// for Load to keep that section.
        /// </summary>
        public bool SideBySideStackingRulesFormMaximized
        {
            get { return m_bSideBySideStackingRulesFormMaximized; }
            set { m_AnyChanged |= (m_bSideBySideStackingRulesFormMaximized != value); m_bSideBySideStackingRulesFormMaximized = value; }
        }

        /// <summary>
        /// Written only for the combined layout. Load does not reset it, so other layouts keep the
        /// constructor's true or a value set earlier.
        /// </summary>
        public bool HidePreferencesThatDoNotApply
        {
            get { return m_bHidePreferencesThatDoNotApply; }
            set { m_AnyChanged |= (m_bHidePreferencesThatDoNotApply != value); m_bHidePreferencesThatDoNotApply = value; }
        }

        #endregion Properties

        #region Methods
        /// <summary>
        /// Resets the section flags, layout, accept action and PreserveConfiguratorSize, then
        /// overlays whatever the file holds. Any missing, malformed or unreadable file is treated
        /// as no file, so a single bad value also drops every value that would have been read after
        /// it.
        /// </summary>
        public void Load()
        {
            // Defaults
            m_HasAddSettings = false;
            // The section flags are cleared first. Only the derivation at the end of the try block
            // sets them again, and an exception skips it.
            m_HasDECSettings = false;
            m_HasRoomCfgSettings = false;
            m_HasWrapSettings = false;
            HasSideBySideStackingRulesFormSettings = false;
            // Layout and accept action return to Unknown so that a file without them does not keep
            // a previous Load's values. Sizes and splitter positions are not reset and do keep
            // earlier values.
            m_eDECLayout = ApplicationPrefs.DECFormLayouts.Unknown;
            m_eDECDefaultAction = DECAcceptActions.Unknown;
            // Only the combined layout's entry in the file can turn this off again.
            m_bPreserveConfiguratorSize = true;

            // Cleared here and set again from the layout after reading.
            HasStepSettings = false;

            // The invariant culture matches Save, so decimal points and number formats round-trip
            // whatever the user's regional settings are.
            IFormatProvider ifp = CultureInfo.InvariantCulture;
            // Any exception inside this block jumps past the flag derivation. Values read before
            // the failure stay in the fields, while every Has flag stays false, so Save would
            // write no sections for them.
            try
            {
                // When the file is missing, the derived flags below are still computed from the
                // current field values.
                if (System.IO.File.Exists(m_sFullPath) == true)
                {
                    // A file that is not well-formed XML throws here, before any value is read.
                    XmlDocument propertiesDoc = new XmlDocument();
                    propertiesDoc.Load(m_sFullPath);

                    // Only element children of the root are read, and the root's name is never
                    // checked. Unknown sections and unknown child elements are skipped silently,
                    // so adding a new element here does not break older files.
                    foreach (XmlNode node in propertiesDoc.DocumentElement.ChildNodes)
                    {
                        // Comments, whitespace and processing instructions under the root are
                        // skipped by this node-type test.
                        if (node.NodeType == XmlNodeType.Element)
                        {
                            // Section names match case-sensitively, so "dec" or "Dec" is ignored
                            // like any unknown section.
                            switch (node.Name)
                            {
                                // The inner loops visit every child node, not only elements.
                                // Comment and text nodes have names such as "#comment" that match
                                // no case. When an element repeats, the last one read wins.
                                case "DEC":
                                    foreach (XmlNode element in node.ChildNodes)
                                    {
                                        // InnerText joins all text in the element. An empty
                                        // element gives an empty string, which the integer and
                                        // boolean parsers reject with an exception.
                                        string s = element.InnerText;
                                        switch (element.Name)
                                        {
                                            case "Width":
                                                // Convert.ToInt32 with a format provider allows
                                                // surrounding whitespace and a sign but no decimal
                                                // point, so "640" reads and "640.0" throws.
                                                m_szDEC.Width = Convert.ToInt32(s, ifp);
                                                break;
                                            case "Height":
                                                m_szDEC.Height = Convert.ToInt32(s, ifp);
                                                break;
                                            case "VSplitter":
                                                m_nDECVSplitPos = Convert.ToInt32(s, ifp);
                                                break;
                                            case "HSplitter":
                                                m_nDECHSplitPos = Convert.ToInt32(s, ifp);
                                                break;
                                            case "VSplitter2New":
                                                // VSplitter2New fills the V2 field directly,
                                                // bypassing the threshold in its setter.
                                                m_nDECVSplitPos2 = Convert.ToInt32(s, ifp);
                                                break;
                                            case "HSplitter2":
                                                m_nDECHSplitPos2 = Convert.ToInt32(s, ifp);
                                                break;
                                            case "DECLayout":
                                                // int.Parse accepts any integer, so an out-of-range
                                                // number becomes an enum value that has no name
                                                // rather than causing a failure.
                                                m_eDECLayout = (DECFormLayouts)int.Parse(s);
                                                break;
                                            case "DECDefaultAcceptAction":
                                                // Like DECLayout, this is parsed without the
                                                // invariant provider and cast without a range check.
                                                m_eDECDefaultAction = (DECAcceptActions)int.Parse(s);
                                                break;
                                            case "Maximized":
                                                // Convert.ToBoolean accepts True or False in any
                                                // letter case, with surrounding whitespace. Anything
                                                // else, such as 1, throws.
                                                m_DECMaximized = Convert.ToBoolean(s, ifp);
                                                break;
                                            case "SplitterLimitsPos":
                                                {
                                                    // These values go through the public setters rather
                                                    // than the fields, so they set the change flag,
                                                    // which is cleared at the end of Load.
                                                    SplitterLimitsPos = int.Parse(s, ifp);
                                                }
                                                break;
                                            case "SplitterQuestionsPos":
                                                {
                                                    // Read through its setter, which compares with the
                                                    // current value. No threshold applies here.
                                                    SplitterQuestionsPos = int.Parse(s, ifp);
                                                }
                                                break;
                                            case "SplitterTopPos":
                                                {
                                                    SplitterTopPos = int.Parse(s, ifp);
                                                }
                                                break;
                                            case "SplitterRenderControlPos":
                                                {
                                                    SplitterRenderControlPos = int.Parse(s, ifp);
                                                }
                                                break;
                                            case "SplitterContainerTopPos":
                                                {
                                                    SplitterContainerTopPos = int.Parse(s, ifp);
                                                }
                                                break;
                                            case "SplitterContainerLimitsPos":
                                                {
                                                    SplitterContainerLimitsPos = int.Parse(s, ifp);
                                                }
                                                break;
                                            case "UpdatePreferencesOnAccept":
                                                {
                                                    // bool.Parse reads the True or False that Save
                                                    // writes.
                                                    UpdatePreferencesOnAccept = bool.Parse(s);
                                                }
                                                break;
                                            case ELEMENT_NAME_SHOW_SIMPLE_UNIT_DIMENSIONS:
                                                // Read straight into the field, so it neither marks
                                                // the preferences changed nor depends on the layout.
                                                m_bShowSimpleUnitDimensions = System.Convert.ToBoolean(s, ifp);
                                                break;
                                            case ELEMENT_NAME_COMBINED_DRAWING_HEIGHT:
                                                // Parsed with the invariant culture, where a point
                                                // is the decimal separator and a comma is taken as a
                                                // group separator, so "0.35" reads as 0.35 and
                                                // "0,35" as 35.
                                                m_dCombinedDrawingHeight = System.Convert.ToDouble(s, CultureInfo.InvariantCulture);
                                                break;
                                            case ELEMENT_NAME_COMBINED_ANSWERS_HEIGHT:
                                                m_dCombinedAnswersHeight = System.Convert.ToDouble(s, CultureInfo.InvariantCulture);
                                                break;
                                            case ELEMENT_NAME_COMBINED_TABS_HEIGHT:
                                                m_dCombinedTabsHeight = System.Convert.ToDouble(s, CultureInfo.InvariantCulture);
                                                break;
                                            case ELEMENT_NAME_COMBINED_DISPLAY_TABS:
                                                // Saved as True or False and parsed the same way, in
                                                // any letter case.
                                                m_bCombinedDisplayTabs = bool.Parse(s);
                                                break;
                                            case ELEMENT_NAME_COMBINED_LEFT_SIDE_WIDTH:
                                                m_dCombinedLeftSideWidth = System.Convert.ToDouble(s, CultureInfo.InvariantCulture);
                                                break;
                                            case ELEMENT_NAME_COMBINED_RIGHT_SIDE_WIDTH:
                                                m_dCombinedRightSideWidth = System.Convert.ToDouble(s, CultureInfo.InvariantCulture);
                                                break;
                                            case ELEMENT_NAME_PRESERVE_CONFIGURATOR_SIZE:
                                                // Read straight into the field, so it does not mark
                                                // the preferences changed. The reset to true above
                                                // is replaced only when this element is present.
                                                m_bPreserveConfiguratorSize = bool.Parse(s);
                                                break;
                                            case ELEMENT_NAME_HIDE_PREFERENCES_THAT_DO_NOT_APPLY:
                                                // Read regardless of layout, although Save writes it
                                                // only for the combined layout.
                                                m_bHidePreferencesThatDoNotApply = bool.Parse(s);
                                                break;
                                        }
                                    }
                                    break;
                                // The Wrap section holds only a size, one splitter and the
                                // maximized state. Other elements in it are skipped.
                                case "Wrap":
                                    foreach (XmlNode element in node.ChildNodes)
                                    {
                                        string s = element.InnerText;
                                        switch (element.Name)
                                        {
                                            case "Width":
                                                m_szWrap.Width = Convert.ToInt32(s, ifp);
                                                break;
                                            case "Height":
                                                m_szWrap.Height = Convert.ToInt32(s, ifp);
                                                break;
                                            case "VSplitter":
                                                m_nWrapVSplitPos = Convert.ToInt32(s, ifp);
                                                break;
                                            case "Maximized":
                                                m_WrapMaximized = Convert.ToBoolean(s, ifp);
                                                break;
                                        }
                                    }
                                    break;

                                // RoomConfigurator uses HSplitter plus separate top and bottom
                                // vertical splitters.
                                case "RoomConfigurator":
                                    foreach (XmlNode element in node.ChildNodes)
                                    {
                                        string s = element.InnerText;
                                        switch (element.Name)
                                        {
                                            case "Width":
                                                m_szRoomCfg.Width = Convert.ToInt32(s, ifp);
                                                break;
                                            case "Height":
                                                m_szRoomCfg.Height = Convert.ToInt32(s, ifp);
                                                break;
                                            case "HSplitter":
                                                m_iRoomCfgHSplitPos = Convert.ToInt32(s, ifp);
                                                break;
                                            case "VTopSplitter":
                                                m_iRoomCfgVTopSplitPos = Convert.ToInt32(s, ifp);
                                                break;
                                            case "VBottomSplitter":
                                                m_iRoomCfgVBottomSplitPos = Convert.ToInt32(s, ifp);
                                                break;
                                            case "Maximized":
                                                m_RoomCfgMaximized = Convert.ToBoolean(s, ifp);
                                                break;
                                        }
                                    }
                                    break;

                                // The Add form's single splitter is stored as Splitter.
                                case "AddForm":
                                    foreach (XmlNode element in node.ChildNodes)
                                    {
                                        string s = element.InnerText;
                                        switch (element.Name)
                                        {
                                            case "Width":
                                                m_szAdd.Width = Convert.ToInt32(s, ifp);
                                                break;
                                            case "Height":
                                                m_szAdd.Height = Convert.ToInt32(s, ifp);
                                                break;
                                            case "Splitter":
                                                m_iAddSplitPos = Convert.ToInt32(s, ifp);
                                                break;
                                            case "Maximized":
                                                m_AddMaximized = Convert.ToBoolean(s, ifp);
                                                break;
                                        }
                                    }
                                    break;
                                // The stacking-rules form keeps only its size and maximized state,
                                // with no splitter.
                                case "SideBySideStackingRulesForm":
                                    foreach (XmlNode element in node.ChildNodes)
                                    {
                                        string s = element.InnerText;
                                        switch (element.Name)
                                        {
                                            case "Width":
                                                m_szSideBySideStackingRulesFormSize.Width = Convert.ToInt32(s, ifp);
                                                break;
                                            case "Height":
                                                m_szSideBySideStackingRulesFormSize.Height = Convert.ToInt32(s, ifp);
                                                break;
                                            case "Maximized":
                                                m_bSideBySideStackingRulesFormMaximized = Convert.ToBoolean(s, ifp);
                                                break;
                                        }
                                    }
                                    break;
                            }
                        }
                    }
                }

                // The Has...Settings flags are derived only from what was read: a section counts
                // as present when it was maximized or had a nonzero width. Save writes a section
                // only when its flag is set, so a form that never reported a size or maximized
                // state is left out of the file.
                m_HasDECSettings = m_DECMaximized || (m_szDEC.Width != 0);
                // Step settings exist only when the stored layout is StepConfigurator; any other
                // layout, including Unknown when no file exists, clears the flag.
                HasStepSettings = (DECLayout == DECFormLayouts.StepConfigurator);
                // Example: a Wrap section with Width 0 and Maximized False gives false here, so
                // the next Save leaves the Wrap section out even though the file had one.
                m_HasWrapSettings = m_WrapMaximized || (m_szWrap.Width != 0);
                m_HasRoomCfgSettings = m_RoomCfgMaximized || (m_szRoomCfg.Width != 0);
                // Width 900 with Maximized False gives true, and width 0 with Maximized True also
                // gives true.
                m_HasAddSettings = m_AddMaximized || (m_szAdd.Width != 0);
                // Same width-or-maximized rule, assigned through the auto-property.
                HasSideBySideStackingRulesFormSettings = m_bSideBySideStackingRulesFormMaximized || (m_szSideBySideStackingRulesFormSize.Width != 0);
            }
            catch
            {
                // Behave like the file did not exist
            }

            // Load itself goes through property setters (the splitter positions and
            // UpdatePreferencesOnAccept), which can set the change flag. Clearing it here means a
            // freshly loaded file counts as unchanged and Save does not rewrite it.
            m_AnyChanged = false;
        }

        /// <summary>
        /// Writes the file only when some property actually changed since the last Load or Save.
        /// Every I/O or XML error is ignored.
        /// </summary>
        public void Save()
        {
            // Changes to the Has... flags through their setters do not mark the preferences as
            // changed, so changing only a flag does not cause a write.
            if (m_AnyChanged == false)
            {
                // Returning here skips the file entirely, so a deleted file is not recreated until
                // some property changes.
                return;
            }
            // The flag is cleared before writing. If the write then fails, the failure is
            // swallowed and the next Save call returns early, so that failed change is not retried
            // until some property changes again.
            m_AnyChanged = false;

            // The try covers both creating the writer and writing to it, so a folder that cannot
            // be written to fails at XmlWriter.Create and is ignored.
            try
            {
                // XmlWriter.Create truncates an existing file. If an exception occurs after this
                // point, the file can be left partly written, and the next Load will then fall
                // back to defaults.
                using (XmlWriter propertyWriter = XmlWriter.Create(m_sFullPath, XmlSettingHelper.GetSettings()))
                {
                    // Numbers and booleans are formatted with the invariant culture to match
                    // Load's parsing.
                    IFormatProvider cultureInfo = CultureInfo.InvariantCulture;

                    // Starts the document with an XML declaration. The writer's other settings
                    // come from XmlSettingHelper.
                    propertyWriter.WriteStartDocument();
                        // The root element name is written here, though Load reads the children of
                        // any root.
                        propertyWriter.WriteStartElement("AppPreferences");
                            // The DEC section always carries the size, layout and maximized state.
                            // What follows depends on the layout.
                            if (m_HasDECSettings == true)
                            {
                                propertyWriter.WriteStartElement("DEC");
                                    propertyWriter.WriteElementString("Width", m_szDEC.Width.ToString(cultureInfo));
                                    propertyWriter.WriteElementString("Height", m_szDEC.Height.ToString(cultureInfo));
                                    // The layout and accept action are written as integers,
                                    // matching Load's int.Parse and cast.
                                    propertyWriter.WriteElementString("DECLayout", ((int)m_eDECLayout).ToString(cultureInfo));
                                    // Writes True or False, which Convert.ToBoolean reads back.
                                    propertyWriter.WriteElementString("Maximized", m_DECMaximized.ToString(cultureInfo));
                                    // The StepConfigurator layout writes only the two side widths.
                                    // Splitter positions, the default accept action and the
                                    // combined heights are left out, so on the next Load they keep
                                    // their in-memory values (zero on a fresh instance).
                                    if (DECLayout == DECFormLayouts.StepConfigurator)
                                    {
                                        // For StepConfigurator these two widths are the only
                                        // layout-specific entries. The combined layout writes the
                                        // same element names, so Load reads them the same way in
                                        // both cases.
                                        propertyWriter.WriteElementString(ELEMENT_NAME_COMBINED_LEFT_SIDE_WIDTH, m_dCombinedLeftSideWidth.ToString(CultureInfo.InvariantCulture));
                                        propertyWriter.WriteElementString(ELEMENT_NAME_COMBINED_RIGHT_SIDE_WIDTH, m_dCombinedRightSideWidth.ToString(CultureInfo.InvariantCulture));
                                    }
                                    else
                                    {
                                        // This branch covers Unknown, ClassicTabs, ClassicTree,
                                        // Graphical, CombinedProductSelectionAndDEC and any
                                        // unnamed value read from the file.
                                        propertyWriter.WriteElementString("VSplitter", m_nDECVSplitPos.ToString(cultureInfo));
                                        propertyWriter.WriteElementString("HSplitter", m_nDECHSplitPos.ToString(cultureInfo));
                                        // The V2 position goes out under VSplitter2New, the name
                                        // Load expects.
                                        propertyWriter.WriteElementString("VSplitter2New", m_nDECVSplitPos2.ToString(cultureInfo));
                                        propertyWriter.WriteElementString("HSplitter2", m_nDECHSplitPos2.ToString(cultureInfo));
                                        propertyWriter.WriteElementString("DECDefaultAcceptAction", ((int)m_eDECDefaultAction).ToString(cultureInfo));
                                        // Splitter positions are written through their getters,
                                        // which return the fields unchanged.
                                        propertyWriter.WriteElementString("SplitterLimitsPos", SplitterLimitsPos.ToString(cultureInfo));
                                        propertyWriter.WriteElementString("SplitterQuestionsPos", SplitterQuestionsPos.ToString(cultureInfo));
                                        propertyWriter.WriteElementString("SplitterTopPos", SplitterTopPos.ToString(cultureInfo));
                                        propertyWriter.WriteElementString("SplitterRenderControlPos", SplitterRenderControlPos.ToString(cultureInfo));
                                        propertyWriter.WriteElementString("SplitterContainerTopPos", SplitterContainerTopPos.ToString(cultureInfo));
                                        propertyWriter.WriteElementString("SplitterContainerLimitsPos", SplitterContainerLimitsPos.ToString(cultureInfo));
                                        // Written with bool.ToString(), which gives "True" or
                                        // "False"; Load reads it back with bool.Parse, which
                                        // accepts either case.
                                        propertyWriter.WriteElementString("UpdatePreferencesOnAccept", UpdatePreferencesOnAccept.ToString());
                                        // Written for every non-Step layout, so this display flag
                                        // is kept for the classic, graphical and combined layouts
                                        // alike.
                                        propertyWriter.WriteElementString(ELEMENT_NAME_SHOW_SIMPLE_UNIT_DIMENSIONS, m_bShowSimpleUnitDimensions.ToString(cultureInfo));

                                        // The combined pane sizes and PreserveConfiguratorSize are
                                        // written only for the combined layout. Load defaults
                                        // PreserveConfiguratorSize to true, so any other layout
                                        // reads it back as true.
                                        if (m_eDECLayout == DECFormLayouts.CombinedProductSelectionAndDEC)
                                        {
                                            // Written with bool.ToString rather than the invariant
                                            // provider. Both produce True or False.
                                            propertyWriter.WriteElementString(ELEMENT_NAME_PRESERVE_CONFIGURATOR_SIZE, m_bPreserveConfiguratorSize.ToString());
                                            propertyWriter.WriteElementString(ELEMENT_NAME_COMBINED_DRAWING_HEIGHT, m_dCombinedDrawingHeight.ToString(CultureInfo.InvariantCulture));
                                            propertyWriter.WriteElementString(ELEMENT_NAME_COMBINED_ANSWERS_HEIGHT, m_dCombinedAnswersHeight.ToString(CultureInfo.InvariantCulture));
                                            propertyWriter.WriteElementString(ELEMENT_NAME_COMBINED_TABS_HEIGHT, m_dCombinedTabsHeight.ToString(CultureInfo.InvariantCulture));
                                            // Stored under the element name CombinedDisplayTabs,
                                            // which Load maps back to CombinedShowTabs.
                                            propertyWriter.WriteElementString(ELEMENT_NAME_COMBINED_DISPLAY_TABS, m_bCombinedDisplayTabs.ToString());
                                            propertyWriter.WriteElementString(ELEMENT_NAME_COMBINED_LEFT_SIDE_WIDTH, m_dCombinedLeftSideWidth.ToString(CultureInfo.InvariantCulture));
                                            propertyWriter.WriteElementString(ELEMENT_NAME_COMBINED_RIGHT_SIDE_WIDTH, m_dCombinedRightSideWidth.ToString(CultureInfo.InvariantCulture));
                                            // Saved only here, so only the combined layout keeps a
                                            // false value across runs.
                                            propertyWriter.WriteElementString(ELEMENT_NAME_HIDE_PREFERENCES_THAT_DO_NOT_APPLY, m_bHidePreferencesThatDoNotApply.ToString());
                                        }
                                    }
                                // Closes the DEC element for every layout.
                                propertyWriter.WriteEndElement();
                            }

                            // Each remaining section is written only when its flag is set, in the
                            // fixed order Wrap, RoomConfigurator, AddForm, then the stacking-rules
                            // form. Load does not depend on that order.
                            if (m_HasWrapSettings == true)
                            {
                                propertyWriter.WriteStartElement("Wrap");
                                    propertyWriter.WriteElementString("Width", m_szWrap.Width.ToString(cultureInfo));
                                    propertyWriter.WriteElementString("Height", m_szWrap.Height.ToString(cultureInfo));
                                    propertyWriter.WriteElementString("VSplitter", m_nWrapVSplitPos.ToString(cultureInfo));
                                    propertyWriter.WriteElementString("Maximized", m_WrapMaximized.ToString(cultureInfo));
                                propertyWriter.WriteEndElement();
                            }
                            // A room configurator with width 0 that was never maximized is skipped
                            // here after Load.
                            if (m_HasRoomCfgSettings == true)
                            {
                                propertyWriter.WriteStartElement("RoomConfigurator");
                                    propertyWriter.WriteElementString("Width", m_szRoomCfg.Width.ToString(cultureInfo));
                                    propertyWriter.WriteElementString("Height", m_szRoomCfg.Height.ToString(cultureInfo));
                                    propertyWriter.WriteElementString("HSplitter", m_iRoomCfgHSplitPos.ToString(cultureInfo));
                                    propertyWriter.WriteElementString("VTopSplitter", m_iRoomCfgVTopSplitPos.ToString(cultureInfo));
                                    propertyWriter.WriteElementString("VBottomSplitter", m_iRoomCfgVBottomSplitPos.ToString(cultureInfo));
                                    propertyWriter.WriteElementString("Maximized", m_RoomCfgMaximized.ToString(cultureInfo));
                                propertyWriter.WriteEndElement();
                            }
                            // Written under the AddForm name that Load matches.
                            if (m_HasAddSettings == true)
                            {
                                propertyWriter.WriteStartElement("AddForm");
                                    propertyWriter.WriteElementString("Width", m_szAdd.Width.ToString(cultureInfo));
                                    propertyWriter.WriteElementString("Height", m_szAdd.Height.ToString(cultureInfo));
                                    propertyWriter.WriteElementString("Splitter", m_iAddSplitPos.ToString(cultureInfo));
                                    propertyWriter.WriteElementString("Maximized", m_AddMaximized.ToString(cultureInfo));
                                propertyWriter.WriteEndElement();
                            }
                            // The stacking-rules section uses the auto-property flag, which Load
                            // recomputes from width and maximized state.
                            if (HasSideBySideStackingRulesFormSettings == true)
                            {
                                propertyWriter.WriteStartElement("SideBySideStackingRulesForm");
                                    propertyWriter.WriteElementString("Width", m_szSideBySideStackingRulesFormSize.Width.ToString(cultureInfo));
                                    propertyWriter.WriteElementString("Height", m_szSideBySideStackingRulesFormSize.Height.ToString(cultureInfo));
                                    propertyWriter.WriteElementString("Maximized", m_bSideBySideStackingRulesFormMaximized.ToString(cultureInfo));
                                propertyWriter.WriteEndElement();
                            }
                        // Closes the root element.
                        propertyWriter.WriteEndElement();
                    // Ends the document. Leaving the using block then disposes the writer, which
                    // flushes and closes the file.
                    propertyWriter.WriteEndDocument();
                }
            }
            catch
            {
                // Do nothing on failure
            }
        }
        #endregion Methods
    }
}
