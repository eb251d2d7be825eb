namespace Zenrara {
    public class CPublicVariables {
        public static LD.CDbfile dbGraphics;       // Making this Public is a kludge.
    }
}
