namespace Buttons {
    /// <summary>
    ///   Класс с сильно типизированными ресурсами и т.д.
    /// </summary>
    // Этот класс был автоматически создан с помощью StronglyTypedResourceBuilder
    // класса генератора путем обработки файла ресурсов, такого как sounds.resx.
    // Чтобы добавить или удалить нужный элемент, измените sounds.resx и запустите инструменты как
    // ResGen с параметром /str, скомпилировав файл конфигурации VS.NET по оператору:
    // >ResGen /str sounds.resx
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class resSounds {
        /// <summary>
        /// Created lazily on first access and then reused.
        /// </summary>
        private static global::System.Resources.ResourceManager resourceMan;
        private static global::System.Globalization.CultureInfo resourceCulture;
        /// <summary>
        /// Constructor exists only so the type can be instantiated; all members are static.
        /// </summary>
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal resSounds() {
        }
        /// <summary>
        ///   Возвращает кэшированный экземпляр ResourceManager, использованный этим классом.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                // The null check is not locked, so two threads may each build a manager; either
                // result serves the same data.
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("Buttons.resSounds", typeof(resSounds).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        /// <summary>
        ///   Переопределяет свойство CurrentUICultureThread текущего
        ///   потока для всех обращений к ресурсу с помощью этого класса со строгой типизацией.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture {
            // Null means resource lookups follow the current UI culture.
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        /// <summary>
        /// Each sound property returns the raw bytes of a bundled resource; the cast yields null if
        /// the entry is missing.
        /// </summary>
        internal static byte[] LevelSubmitted {
            get {
                object obj = ResourceManager.GetObject("LevelSubmitted", resourceCulture);
                return ((byte[])(obj));
            }
        }
        internal static byte[] ShapeHit {
            get {
                object obj = ResourceManager.GetObject("ShapeHit", resourceCulture);
                return ((byte[])(obj));
            }
        }
        internal static byte[] Swap {
            get {
                object obj = ResourceManager.GetObject("Swap", resourceCulture);
                return ((byte[])(obj));
            }
        }
        internal static byte[] TimeBonus {
            get {
                object obj = ResourceManager.GetObject("TimeBonus", resourceCulture);
                return ((byte[])(obj));
            }
        }
        internal static byte[] WeaponBonus {
            get {
                object obj = ResourceManager.GetObject("WeaponBonus", resourceCulture);
                return ((byte[])(obj));
            }
        }
    }
}
