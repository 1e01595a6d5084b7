/*
 * Carries the new map type, as an EMapTypeId value, for a map-type-change routed event.
 */
using System.Windows;


namespace Calvobex.GoogleMap.Events
{
    public class MapTypeIdChangedRoutedEventArgs : RoutedEventArgs
    {
        private EMapTypeId mapTypeId;

        public EMapTypeId MapTypeId
        {
            get { return mapTypeId; }
            set { mapTypeId = value; }
        }

        public MapTypeIdChangedRoutedEventArgs(EMapTypeId mapTypeId)
        {
            MapTypeId = mapTypeId;
        }
    }
}
