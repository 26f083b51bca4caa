/*
 * Converts cabling model objects and whole projects to and from XML text with
 * DataContractSerializer, always passing the six concrete model types as known types so that
 * polymorphic members round-trip. Serialization writes into a memory stream and decodes the bytes
 * as UTF-8. Deserialization first reads the root element name to choose the target type, then
 * reads the text back through a serializer built for that type.
 */
using System;
using System.IO;
using System.Linq;
using System.Runtime.Serialization;
using System.Text;
using System.Xml.Linq;
using dalviVo.ICabling.Models;
using dalviVo.ICabling.Models.Properties;


namespace dalviVo.ICabling;

public static class CablingSerialization
{
  /// <summary>
  /// Builds a new array on every access. Only the types listed here are found by the root-element
  /// lookup, so Deserialize returns null for text made by the CablingProject overload.
  /// </summary>
  public static Type[] TypesList => new Type[]
                                    {
                                      typeof(CablingRootRack),
                                      typeof(CablingSubRack),
                                      typeof(CablingCopperMedia),
                                      typeof(CablingFiberOpticMedia),
                                      typeof(CablingWorkspaceUser),
                                      typeof(CablingGenericUser),
                                    };

  /// <summary>
  /// Union drops duplicates, so a type already in source appears once.
  /// </summary>
  public static Type[] AddTypes(Type[] source) => source.Union(TypesList).ToArray();


  private static XmlObjectSerializer GetSerializer(this CablingObject item) => GetSerializer(item.GetType());
  private static XmlObjectSerializer GetSerializer(Type itemType) => new DataContractSerializer(itemType, TypesList);

  public static string Serialize(this CablingObject item)
  {
    var dataContractSerializer = item.GetSerializer();
    byte[] serialized;

    using (var stream = new MemoryStream())
    {
      dataContractSerializer.WriteObject(stream, item);
      serialized = stream.ToArray();
      stream.Close();
    }

    return Encoding.UTF8.GetString(serialized);
  }

  public static string Serialize(this CablingProject project)
  {
    var dataContractSerializer = GetSerializer(typeof(CablingProject));
    byte[] serialized;

    using (var stream = new MemoryStream())
    {
      dataContractSerializer.WriteObject(stream, project);
      serialized = stream.ToArray();
      stream.Close();
    }

    return Encoding.UTF8.GetString(serialized);
  }

  public static CablingObject Deserialize(string serializedText)
  {
    var serializedType = GetSerializedTextContentType(serializedText);

    if (serializedType == null)
    {
      return null;
    }

    var dataContractSerializer = GetSerializer(serializedType);

    using var stream = new MemoryStream(Encoding.UTF8.GetBytes(serializedText));
    stream.Seek(0, SeekOrigin.Begin);

    using var streamReader = new StreamReader(stream);
    return dataContractSerializer.ReadObject(streamReader.BaseStream) as CablingObject;
  }

  public static Type GetSerializedTextContentType(string serializedText)
  {
    // Throws on text that is not well-formed XML. The match compares class names, which equal the
    // root element name only while the data contract keeps its default name.
    var xmlParsed = XElement.Parse(serializedText);
    var rootObjectTypeName = xmlParsed.Name.LocalName;
    return TypesList.FirstOrDefault(x => x.Name == rootObjectTypeName);
  }
}
