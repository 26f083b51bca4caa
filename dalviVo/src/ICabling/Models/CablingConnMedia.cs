/*
 * Abstract base for copper or fiber optic connection media, adding no members.
 */
using System.Runtime.Serialization;


namespace dalviVo.ICabling.Models;

[DataContract(IsReference = true)]
public abstract class CablingConnMedia : CablingObject
{
}
