/*
 * Captures one intercepted method call so it can be sent to the server: its name, its arguments,
 * and the serialization, compression and encryption types to use. The types come from attributes
 * on the public instance method of WorkspaceInterface2012 with the same name, so the call name
 * must match a method there. The remoting proxy creates these objects and the attachment builder
 * consumes them.
 */
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using DI.Classes;

namespace Magellan.Client
{   public class StoredCall
    {
        public readonly string MethodName;
        public readonly object[] Args;
        public readonly EnumSerializationType SerializationType;
        public readonly EnumCompressionType CompressionType;
        public readonly EnumEncryptionType EncryptionType;

        public StoredCall(IMessage m)
        {   var mcm = (IMethodCallMessage)m;

            MethodName = mcm.MethodName;
            var mi = typeof(WorkspaceInterface2012).GetMethod(mcm.MethodName, BindingFlags.InvokeMethod | BindingFlags.Public | BindingFlags.Instance);

            // An attribute counts only if there is exactly one. With none or several, the value
            // from a parameterless attribute is used; serialization and compression below follow
            // the same rule.
            if (mi.GetCustomAttributes(typeof(EncryptionAttribute), false).Length == 1)
            {   var encryptionAttribute = mi.GetCustomAttributes(typeof(EncryptionAttribute), false)[0] as EncryptionAttribute;
                if (encryptionAttribute != null)
                    EncryptionType = encryptionAttribute.EncryptionType;
            }
            else EncryptionType = new EncryptionAttribute().EncryptionType;

            if (mi.GetCustomAttributes(typeof(SerializationAttribute), false).Length == 1)
            {   var serializationAttribute = mi.GetCustomAttributes(typeof(SerializationAttribute), false)[0] as SerializationAttribute;
                if (serializationAttribute != null)
                    SerializationType = serializationAttribute.SerializationType;
            }
            else SerializationType = new SerializationAttribute().SerializationType;

            if (WorkspaceClient.DisableCompression)
                CompressionType = EnumCompressionType.None;

            if (mi.GetCustomAttributes(typeof(CompressionAttribute), false).Length == 1)
            {   var compressionAttribute = mi.GetCustomAttributes(typeof(CompressionAttribute), false)[0] as CompressionAttribute;
                if (compressionAttribute != null)
                    CompressionType = compressionAttribute.CompressionType;
            }
            else CompressionType = new CompressionAttribute().CompressionType;

            // Arguments are kept as the call message gives them and are serialized later by
            // CreateAttachment.
            Args = mcm.Args;
        }
    }
}
