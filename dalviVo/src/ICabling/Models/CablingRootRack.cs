/*
 * Top rack node, linked back to its CablingProject. It holds the plant name and the fiber optic
 * cable settings: laying, euroclass, diameter, application, wavelength, connections, connector
 * type, description, part number and pig tails. It also holds the copper cable settings:
 * euroclass, category, shielding and cable type.
 */
using System.Runtime.Serialization;
using alritixBase.ICablingDB;
using dalviVo.ICabling.Models.Properties;


namespace dalviVo.ICabling.Models;

[DataContract(IsReference = true)]
public class CablingRootRack : CablingRack
{
  /// <summary>
  /// No initializer and a private setter, so it stays null unless set inside the class or read back
  /// from XML.
  /// </summary>
  [DataMember]
  public TeICabFoCable FOCable { get; private set; }

  /// <summary>
  /// Without DataMember this member is left out of the XML, so a root rack read back by Deserialize
  /// has it null.
  /// </summary>
  public TeICabCuCable CuCable { get; private set; }

  /// <summary>
  /// The only member here with a public setter; with IsReference, the link back to the project is
  /// written as an id reference.
  /// </summary>
  [DataMember]
  public CablingProject CablingProject { get; set; }

  [DataMember]
  public RootRackPlantNameProp PlantNameProp { get; private set; } = new RootRackPlantNameProp();

  [DataMember]
  public FiberOpticLayingProp FOLayingProp { get; private set; } = new FiberOpticLayingProp();

  [DataMember]
  public FiberOpticEuroclassProp FOEuroclassProp { get; private set; } = new FiberOpticEuroclassProp();

  [DataMember]
  public FiberOpticDiameterProp FODiameterProp { get; private set; } = new FiberOpticDiameterProp();

  [DataMember]
  public FiberOpticApplicationProp FOApplicationProp { get; private set; } = new FiberOpticApplicationProp();

  [DataMember]
  public FiberOpticWaveLenProp FOWaveLenProp { get; private set; } = new FiberOpticWaveLenProp();

  [DataMember]
  public FiberOpticaNumConnectionsProp FONumConnectionsProp { get; private set; } = new FiberOpticaNumConnectionsProp();

  [DataMember]
  public FiberOpticConnectionTypeProp FOConnectionTypeProp { get; private set; } = new FiberOpticConnectionTypeProp();

  [DataMember]
  public FiberOpticConnectorTypeProp FOConnectorTypeProp { get; private set; } = new FiberOpticConnectorTypeProp();

  [DataMember]
  public FiberOpticDescriptionProp FODescriptionProp { get; private set; } = new FiberOpticDescriptionProp();

  [DataMember]
  public FiberOpticPartNumberProp FOPartNumberProp { get; private set; } = new FiberOpticPartNumberProp();

  [DataMember]
  public FiberOpticConnectorProp FOConnectorProp { get; private set; } = new FiberOpticConnectorProp();

  [DataMember]
  public FiberOpticPigTailsProp FOPigTailsProp { get; private set; } = new FiberOpticPigTailsProp();

  [DataMember]
  public CopperMediaEuroclassProp CuEuroclassProp { get; private set; } = new CopperMediaEuroclassProp();

  [DataMember]
  public CopperMediaCategoryProp CuCategoryProp { get; private set; } = new CopperMediaCategoryProp();

  [DataMember]
  public CopperMediaShieldedProp CuShieldedProp { get; private set; } = new CopperMediaShieldedProp();

  [DataMember]
  public CopperMediaCableTypeProp CuCableTypeProp { get; private set; } = new CopperMediaCableTypeProp();
}
