/*
 * Plain ordered collection of measurement read results.
 */
using System.Collections.ObjectModel;

namespace M48Lib.Communication.Data
{
    public class MeasurementReadCollection : Collection<MeasurementRead>
    {
        public MeasurementReadCollection()
        {

        }
    }
}
