/*
 * Maps int keys to controller catalogue entries and adds no members of its own.
 */
namespace dalviVo;

using System.Collections.Generic;

public class TtHvacController : Dictionary <int, TeHvacController> {}
