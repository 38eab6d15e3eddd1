/*
 * Holds the map's display settings with their defaults and gives them value equality through
 * reflection. Equals and GetHashCode both walk the public properties tagged EqualityKey, so window
 * positions, the 3D window's geometry and the background colour never affect comparison or
 * hashing. The 3D attribute array is compared element by element through 立体属性.Equals. The == and
 * != operators go through the static object.Equals, so two nulls are equal.
 */
using System.Reflection;

namespace Map {
    internal class Appearances : IEquatable<Appearances?> {
        [EqualityKey]
        public bool メインForm最大化 { get; set; } = false;
        [EqualityKey]
        public int 世界座標X { get; set; } = 59608932;
        [EqualityKey]
        public int 世界座標Y { get; set; } = 26426056;
        [EqualityKey]
        public int ズームレベル { get; set; } = 13;
        /// <summary>
        /// Not an equality key, so moving the main window alone leaves two settings equal.
        /// </summary>
        public int メインFormX { get; set; } = 10;
        public int メインFormY { get; set; } = 10;
        [EqualityKey]
        public int メインFormW { get; set; } = 750;
        [EqualityKey]
        public int メインFormH { get; set; } = 550;
        [EqualityKey]
        public int 現パレットidx { get; set; } = 0;
        [EqualityKey]
        public bool 段彩合成 { get; set; } = true;
        [EqualityKey]
        public bool 写真合成 { get; set; } = false;
        [EqualityKey]
        public int 写真透過率 { get; set; } = 0;
        [EqualityKey]
        public bool 相対段彩 { get; set; } = true;
        [EqualityKey]
        public int 段彩透過率 { get; set; } = 10;
        [EqualityKey]
        public int 段彩滑らかさ { get; set; } = 1;
        public bool 立体表示Form最大化 { get; set; } = false;
        public int 立体表示FormX { get; set; } = 20;
        public int 立体表示FormY { get; set; } = 20;
        public int 立体表示FormW { get; set; } = 750;
        public int 立体表示FormH { get; set; } = 550;
        [EqualityKey]
        public int 解像度idx { get; set; } = 3;
        /// <summary>
        /// 解像度idx indexes this list; the default 3 selects 100.
        /// </summary>
        internal static int[] 解像度list = [25, 50, 75, 100, 150, 200, 300, 500, 750, 1000, 1500, 2000, 3000];
        /// <summary>
        /// Member values index 立体属性list; the 13 members give it 13 slots.
        /// </summary>
        internal enum 要素 {
            カメラ距離 = 0,
            Y軸回転,
            X軸回転,
            中心X, 中心Z, 中心Y,
            標高強調倍率,
            光源位置X, 光源位置Z, 光源位置Y,
            光線色R, 光線色G, 光線色B,
        }
        /// <summary>
        /// Sized from the 要素 count, and every slot starts out null.
        /// </summary>
        [EqualityKey]
        public 立体属性[] 立体属性list { get; set; } = new 立体属性[Enum.GetValues<要素>().Length];
        public class 立体属性 : IEquatable<立体属性?> {
            [EqualityKey]
            public float 値 { get; set; } = -9999;
            internal float 最小値 { get; set; } = float.MinValue;
            internal float 最大値 { get; set; } = float.MaxValue;
            internal string 説明 { get; set; } = string.Empty;
            internal RightToLeft 左右反転 { get; set; } = RightToLeft.Yes;
            public bool Equals(立体属性? 別インスタンス) {
                if (別インスタンス == null) { return false; }
                // Example: 1.0 and 1.000005 differ by 0.000005 and are equal, while 1.0 and 1.0001
                // are not.
                return MathF.Abs(値 - 別インスタンス.値) < 0.00001F;
            }
            public override bool Equals(object? オブジェクト) { return オブジェクト is 立体属性 別名 && Equals(別名); }
            // Values within the tolerance are equal, and that is not transitive: only one hash for all keeps Equals and GetHashCode agreed.
            public override int GetHashCode() { return 0; }
        }
        /// <summary>
        /// Not an equality key, so a colour change alone does not make settings differ.
        /// </summary>
        public string 立体背景色 { get; set; } = "#000000";
        public bool Equals(Appearances? 別インスタンス) {
            if (別インスタンス == null) { return false; }
            if (ReferenceEquals(this, 別インスタンス)) { return true; }
            foreach (var 内容 in typeof(Appearances).GetProperties()) {
                if (Attribute.IsDefined(内容, typeof(EqualityKeyAttribute))) {
                    var m1 = 内容.GetValue(this);
                    var m2 = 内容.GetValue(別インスタンス);
                    // Floats use the same 0.00001 tolerance as 立体属性; the current keys are bool,
                    // int and the array.
                    if ((m1 is float 左)
                        && (m2 is float 右)) {
                        if (MathF.Abs(左 - 右) > 0.00001F) { return false; }
                    } else if ((m1 is IEnumerable<object> ls1)
                             && (m2 is IEnumerable<object> ls2)) {
                        // 立体属性[] matches IEnumerable<object> through array covariance, so lists
                        // compare element by element with each element's Equals instead of by
                        // reference.
                        if (!ls1.SequenceEqual(ls2)) { return false; }
                    } else {
                        // The static object.Equals compares boxed bool and int values by value.
                        if (!Equals(m1, m2)) { return false; }
                    }
                }
            }
            return true;
        }
        public override bool Equals(object? オブジェクト) { return オブジェクト is Appearances 別名 && Equals(別名); }
        public override int GetHashCode() {
            var c = new HashCode();
            foreach (var 要素 in typeof(Appearances).GetProperties()) {
                if (Attribute.IsDefined(要素, typeof(EqualityKeyAttribute))) {
                    var 値 = 要素.GetValue(this);
                    // Arrays are added element by element to mirror SequenceEqual; each element
                    // adds 0, whether null or not, so only the list length changes the hash.
                    if (値 is Array ls) {
                        foreach (var n in ls) {
                            c.Add(n);
                        }
                    } else {
                        c.Add(値);
                    }
                }
            }
            return c.ToHashCode();
        }
        /// <summary>
        /// Binds to static object.Equals, which handles nulls before calling the virtual Equals.
        /// </summary>
        public static bool operator ==(Appearances? 左辺, Appearances? 右辺) { return Equals(左辺, 右辺); }
        public static bool operator !=(Appearances? 左辺, Appearances? 右辺) { return !Equals(左辺, 右辺); }
        /// <summary>
        /// Marks which properties take part in Equals and GetHashCode.
        /// </summary>
        [AttributeUsage(AttributeTargets.Property)] internal sealed class EqualityKeyAttribute : Attribute { }
    }
}
