using System;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;
using WeltaRia;

namespace WeltaRia.Data
{
    /// <summary>
    /// The questions and dimensions a PK object carries in its DLL as the resource Injected.bin
    /// (PK data injected at build time) instead of reading them from the brand database: a
    /// binary-serialized copy of the wrapper, whose fields are taken over when it is read.
    /// </summary>
    [Serializable]
    public abstract class PKDataWrapper
    {
        /// <summary>Writes the wrapper to fileLocation as LoadBinarySerialization reads it (the PK compile, before the DLL takes it as Injected.bin).</summary>
        public void GetBinarySerialization(TormeVex.IWTSBinarySerializationTag tag, string fileLocation)
        {
            using (FileStream stream = File.Create(fileLocation))
            {
                new BinaryFormatter().Serialize(stream, this);
            }
        }

        public void LoadBinarySerialization(Stream stream)
        {
            LoadBinarySerialization(stream, null);
        }

        /// <summary>Reads the wrapper from stream; binder, when given, finds the PK types by name.</summary>
        public void LoadBinarySerialization(Stream stream, System.Runtime.Serialization.SerializationBinder binder)
        {
            BinaryFormatter formatter = new BinaryFormatter();
            if (binder != null)
            {
                formatter.Binder = binder;
            }
            object stored = formatter.Deserialize(stream);
            if (stored.GetType() != GetType())
            {
                throw new InvalidDataException("Injected.bin holds a " + stored.GetType().Name + ", not a " + GetType().Name + ".");
            }
            foreach (System.Reflection.FieldInfo field in GetType().GetFields(System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.NonPublic))
            {
                field.SetValue(this, field.GetValue(stored));
            }
        }
    }

    /// <summary>A window set's injected PK data.</summary>
    [Serializable]
    public class WindowSetDataWrapper : PKDataWrapper
    {
        public DimensionList Dimensions { get; set; }
        public QuestionList Questions { get; set; }
        public SystemSettingList SystemSettings { get; set; }
    }

    /// <summary>A wrapping's injected PK data.</summary>
    [Serializable]
    public class WrappingDataWrapper : PKDataWrapper
    {
        public QuestionGroupList Questions { get; set; }
    }

    /// <summary>A window group's injected PK data.</summary>
    [Serializable]
    public class WindowGroupDataWrapper : PKDataWrapper
    {
        public DimensionList Dimensions { get; set; }
    }

    /// <summary>A window's injected PK data.</summary>
    [Serializable]
    public class WindowDataWrapper : PKDataWrapper
    {
        public DimensionList Dimensions { get; set; }
        public QuestionGroupList Questions { get; set; }
        public WindowObjectTypes ObjectType { get; set; }
        public int WrapID { get; set; }
        public SystemSettingList SystemSettings { get; set; }
        public DetachedAnswerList DetachedAnswers { get; set; }
        public WrappingQAGroup WrappingQAGroup { get; set; }
    }

    /// <summary>A grille application's injected PK data.</summary>
    [Serializable]
    public class GrilleAppDataWrapper : PKDataWrapper
    {
        public QuestionList Questions { get; set; }
    }

    /// <summary>A grille pattern's injected PK data.</summary>
    [Serializable]
    public class GrillePatternDataWrapper : PKDataWrapper
    {
        public QuestionList Questions { get; set; }
    }
}
