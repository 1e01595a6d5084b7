/*
 * A warranty length as an int count with its DurationUnitDto unit.
 */
namespace Dravitia.AVA.IO.Dto.v1.Contents
{
    public class WarrantyDurationDto
    {
        public int Duration { get; set; }

        public DurationUnitDto Unit { get; set; }
    }
}
