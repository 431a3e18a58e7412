/*
 * A TGInt32 property named "Type" that reads and writes its stored integer as an eEventType, with
 * casts in both directions.
 */
namespace LORDATIX.Profiles
{
    public sealed class EventMarkerType : LORDATIX.Properties.TGInt32
    {
        //-------------------------------------------
        public EventMarkerType(int aiID) : base(aiID, "Type") { }
        //-------------------------------------------
        public eEventType GetValue() { return (eEventType)this.miValue; }
        //-------------------------------------------
        public void SetValue(eEventType Value) { this.miValue = (int)Value; }
    }
}
