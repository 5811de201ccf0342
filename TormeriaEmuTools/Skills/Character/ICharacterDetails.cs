/*
 * Write-only level, profession and breed inputs for a character.
 */
namespace Tormeria.EmuTools.Skills.Character
{
	interface ICharacterDetails
	{
		int		Level			{ set; }
		int		Profession		{ set; }
		int		Breed			{ set; }
	}
}
