/*
 * Looks up a technical-spec record by tag in the TMemDB singleton and adds it to the caller's list
 * at most once; AddFrontCover does this for the cover tag.
 */
using System.Collections.Generic;
using System.Linq;

namespace dalviVo
{
	public static class IHasTecSpecExtensions
	{
        public static void AddTechSpecByTag(this IHasTecSpec obj, List<TeTecSpec> list, string tagTecSpec)
        {
            if (string.IsNullOrEmpty(tagTecSpec))
                return;

            TeTecSpec check = TMemDB.Instance.tTecSpec.FirstOrDefault(x => x.tag == tagTecSpec);
            // Unknown tags leave the list unchanged.
            if (check == null || list.Contains(check))
                return;

            list.Add(check);
        }

        public static void AddFrontCover(this IHasTecSpec obj, List<TeTecSpec> list)
            => AddTechSpecByTag(obj, list, TeTecSpecExtension.COVER_TAG);
    }
}
