using System;
using LORDATIX.Properties;

namespace ZaldaTix.Common
{
    public sealed class ProjectView : TGInt32
    {
        public ProjectView(int aiID)
        {
            //Used to uniquely identify the Property.
            ID = aiID;
            DataType = eDataType.DTInheritedInt32;

            //Ready to use after construction.
            moReady.Push(true);
        }

        public eProjectView GetValue()
        {
            return (eProjectView)miValue;
        }

        public void SetValue(eProjectView Value)
        {
            // Unlike the other enum properties, this setter does not raise OnValueChanged.
            miValue = (int)Value;
        }
    }
}
