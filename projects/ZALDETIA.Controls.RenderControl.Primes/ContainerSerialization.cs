using System;
using System.IO;
using System.Reflection;
using System.Runtime.Serialization.Formatters.Binary;

namespace ZALDETIA.Controls.RenderControl.Primes
{
    /// <summary>A prime or layer container and all it holds as a string (its binary form in Base64), and back into a container.</summary>
    internal static class ContainerSerialization
    {
        internal static string Get(object Container)
        {
            using (MemoryStream stream = new MemoryStream())
            {
                new BinaryFormatter().Serialize(stream, Container);
                return Convert.ToBase64String(stream.ToArray());
            }
        }

        /// <summary>Every field of the container read back from the string.</summary>
        internal static void Load(object Container, string Serialization)
        {
            object copy = new BinaryFormatter().Deserialize(new MemoryStream(Convert.FromBase64String(Serialization)));
            foreach (FieldInfo field in Container.GetType().GetFields(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic))
                field.SetValue(Container, field.GetValue(copy));
        }
    }
}
