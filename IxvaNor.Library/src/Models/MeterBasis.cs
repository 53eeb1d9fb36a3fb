/*
 * Wraps a clsDataKonfig as a meter's base. The display Name is bez unless bez is blank, in which
 * case it falls back to sName.
 */
using SiMon_Classes;

namespace IxvaNor.Library.Models
{
    public class MeterBasis()
    {

        public clsDataKonfig BaseDataKonfig { get; set; }

        public string Name { get; set; } = "";
        public string Description { get; set; } = "";

        /// <summary>
        /// The parameterless constructor leaves BaseDataKonfig null and both strings empty.
        /// </summary>
        public MeterBasis(clsDataKonfig baseDK) : this()
        {
            BaseDataKonfig = baseDK;
            Name = baseDK.bez.IsNullOrWhiteSpace() ? baseDK.sName : baseDK.bez;
            Description = baseDK.sName;
        }
    }
}
