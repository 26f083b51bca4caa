/*
 * Fiber optic connection media node that adds no members to its base.
 */
using System.Runtime.Serialization;


namespace dalviVo.ICabling.Models;

[DataContract(IsReference = true)]
public class CablingFiberOpticMedia : CablingConnMedia
{
}
