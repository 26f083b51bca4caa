/*
 * Turns a BmsExport into XML text with DataContractSerializer and back again, and can wrap that
 * text in AES encryption. SerializeAndEncrypt runs Serialize and then Encrypt, and
 * DecryptAndDeserialize runs Decrypt and then Deserialize. Both directions share the static key
 * and IV and the same known-type list, so data written with one setting can only be read back with
 * the same one.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.Serialization;
using System.Security.Cryptography;
using System.Text;

namespace BmsExportModels.Serialization;

public static class XmlSerializer
{
    /// <summary>
    /// 32 bytes selects AES-256. Encrypt and Decrypt both read this field.
    /// </summary>
    private static readonly byte[] ENC_KEY = new byte[32];
    /// <summary>
    /// 16 bytes matches the AES block size, which the IV must have.
    /// </summary>
    private static readonly byte[] ENC_IV = new byte[16];
    
    /// <summary>
    /// Builds a new serializer on each call. The known-type list lets it handle graphs that hold
    /// these types where the declared member type is a base type or interface.
    /// </summary>
    static XmlObjectSerializer GetSerializer()
    {
        // also provide the involved types
        var knownTypes = new List<Type>
        {
            typeof(BmsProject),
            typeof(BmsParagraph),
            typeof(BmsTitle),
            typeof(BmsChapter),
            typeof(BmsItem),
            typeof(BmsIOPoints),
            typeof(BmsUserPointList),
            typeof(BmsProjectPrintSettings),
            typeof(BmsSupplier),
            typeof(Customer),
            typeof(CustomerContact)
        };

        var serializer = new DataContractSerializer(typeof(BmsExport), knownTypes);
        return serializer;
    }

    public static string Serialize(BmsExport project)
    {
        var serializer = GetSerializer();
        
        using (var stream = new MemoryStream())
        {
            // WriteObject on a stream writes UTF-8 XML, which the next lines decode to a string.
            // Deserialize encodes it back with UTF-8, so the round trip keeps the same bytes.
            serializer.WriteObject(stream, project);
            
            var arr = stream.ToArray();
            var str = Encoding.UTF8.GetString(arr);
            return str;
        }
    }

    public static BmsExport ? Deserialize(string serializedObject)
    {
        var serializer = GetSerializer();

        using (var stream = new MemoryStream(Encoding.UTF8.GetBytes(serializedObject)))
        {
            stream.Seek(0, SeekOrigin.Begin);
            
            using var reader = new StreamReader(stream);
            // ReadObject reads the underlying stream directly. The as cast turns a root of another
            // type into null instead of throwing.
            return serializer.ReadObject(reader.BaseStream) as BmsExport;
        }
    }

    public static byte[] SerializeAndEncrypt(BmsExport project)
    {
        var serialized = Serialize(project);
        // With the default CBC mode and PKCS7 padding, the output is the text's UTF-8 length
        // rounded up to the next multiple of 16. For example, 100 bytes become 112, and 112 bytes
        // become 128.
        return Encrypt(serialized);
    }

    public static BmsExport? DecryptAndDeserialize(byte[] data)
    {
        var str = Decrypt(data);
        return Deserialize(str);
    }

    static string Decrypt(byte[] data)
    {
        using var aes = Aes.Create();
        
        aes.Key = ENC_KEY;
        aes.IV = ENC_IV;

        var decryptor = aes.CreateDecryptor(aes.Key, aes.IV);

        using var ms = new MemoryStream(data);
        using var cs = new CryptoStream(ms, decryptor, CryptoStreamMode.Read);
        // StreamWriter's default UTF-8 without a byte order mark is read back correctly by the
        // default reader. Data not produced with the same key and IV usually fails the padding
        // check and throws a CryptographicException.
        using var reader = new StreamReader(cs);
        return reader.ReadToEnd();
    }

    static byte[] Encrypt(string text)
    {
        using var aes = Aes.Create();
        
        aes.Key = ENC_KEY;
        aes.IV = ENC_IV;

        var encryptor = aes.CreateEncryptor(aes.Key, aes.IV);  

        using var ms = new MemoryStream();
        using var cs = new CryptoStream(ms, encryptor, CryptoStreamMode.Write);
        // Disposing the writer flushes it and closes the CryptoStream, which writes the final
        // padded block. ToArray, which still works on a closed MemoryStream, then sees the
        // complete ciphertext.
        using (var writer = new StreamWriter(cs))
        {
            writer.Write(text);
        }

        return ms.ToArray();
    }
}
