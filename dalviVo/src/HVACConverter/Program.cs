/*
 * Deserializes the project file named by the first command-line argument, clears its hvac member
 * and writes the re-serialized project to a new temporary file. The outcome goes to standard
 * output as two lines: "SUCCESS" and the temporary file's path, or "FAILED" and the exception
 * message. A calling process can read the result from the console.
 */
using System;
using System.Linq;
using System.Xml.Linq;
using System.IO;
using System.Runtime.Serialization;

namespace HVACConverter
{
    class Program
    {
        static void Main(string[] args)
        {
            try
            {
                // With no argument this throws IndexOutOfRangeException, which the catch below
                // reports as FAILED.
                string filename = args[0];

                XElement verStr =
                                (from e in XElement.Load(filename).Elements()
                                 where e.Name.LocalName == "ProjectVersion"
                                 select e).FirstOrDefault();

                if (verStr != null)
                {
                    int version = (int)verStr;
                }

                using (StreamReader sr = new StreamReader(filename))
                {
                    // Every concrete type that can appear under a declared base or object member
                    // must be listed, or ReadObject fails on it. The two AddTypes calls return
                    // arrays that replace this one.
                    Type[] knownTypes = {
                                            typeof(dalviVo.TElPlnData),
                                            typeof(dalviVo.TElColData),
                                            typeof(dalviVo.KnxPlant),
                                            typeof(dalviVo.KnxDevice),
                                            typeof(VelbeTro.Folder),
                                            typeof(dalviVo.TypicalItem)
                                        };
                    knownTypes = dalviVo.HVACSerialization.AddTypes(knownTypes);
                    knownTypes = dalviVo.ICabling.CablingSerialization.AddTypes(knownTypes);
                    DataContractSerializer ser = new System.Runtime.Serialization.DataContractSerializer(typeof(dalviVo.TElPrjData), knownTypes);

                    dalviVo.TElPrjData projectData = (dalviVo.TElPrjData)ser.ReadObject(sr.BaseStream);
                    sr.BaseStream.Seek(0, SeekOrigin.Begin);

                    // Cleared after reading, so the written copy carries no hvac data.
                    projectData.hvac = null;

                    // to avoid sharing memory (https://stackoverflow.com/questions/14082979/why-does-data-contract-serializer-crash-when-called-multiple-times)
                    string data;
                    MemoryStream ms = new MemoryStream();
                    ser.WriteObject(ms, projectData);
                    ms.Seek(0, SeekOrigin.Begin);
                    using (StreamReader sr2 = new StreamReader(ms))
                    {
                        data = sr2.ReadToEnd();
                    }                    

                    // GetTempFileName creates an empty, uniquely named file, and WriteAllText then
                    // overwrites it with the XML text as UTF-8.
                    string tempFile = System.IO.Path.GetTempFileName();
                    System.IO.File.WriteAllText(tempFile, data);

                    Console.WriteLine("SUCCESS");
                    Console.WriteLine(tempFile);
                }


            }
            catch (Exception ex)
            {
                Console.WriteLine("FAILED");
                Console.WriteLine(ex.Message);
            }
            
        }
    }
}
