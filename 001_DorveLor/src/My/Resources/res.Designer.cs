namespace DorveLor.My.Resources {
    
    
    /// <summary>
    ///A强类型资源类，用于查找本地化的字符串等。
    /// </summary>
    // 此类是由 StronglyTypedResourceBuilder
    // 类通过类似于 ResGen 或 Visual Studio 的工具自动生成的。
    // 若要添加或移除成员，请编辑 .ResX 文件，然后重新运行 ResGen
    // (以 /str 作为命令选项)，或重新生成 VS 项目。
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    internal class res {
        private static global::System.Resources.ResourceManager resourceMan;
        private static global::System.Globalization.CultureInfo resourceCulture;
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal res() {
        }
        /// <summary>
        ///返回此类使用的缓存的 ResourceManager 实例。
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("DorveLor.res", typeof(res).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        /// <summary>
        ///使用此强类型资源类，为所有资源查找
        ///重写当前线程的 CurrentUICulture 属性。
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        /// <summary>
        ///查找类似 路径{0}不存在，不能保存二维码图片。 的本地化字符串。
        /// </summary>
        internal static string R1001 {
            get {
                return ResourceManager.GetString("R1001", resourceCulture);
            }
        }
        /// <summary>
        ///查找类似 Image file format  or barcode format not supported: {0} 的本地化字符串。
        /// </summary>
        internal static string R1002 {
            get {
                return ResourceManager.GetString("R1002", resourceCulture);
            }
        }

        /// <summary>
        ///查找类似 Parameter error 的本地化字符串。
        /// </summary>
        internal static string R1003 {
            get {
                return ResourceManager.GetString("R1003", resourceCulture);
            }
        }
        /// <summary>
        ///查找类似 File not found: {0} 的本地化字符串。
        /// </summary>
        internal static string R1004 {
            get {
                return ResourceManager.GetString("R1004", resourceCulture);
            }
        }
        /// <summary>
        ///查找类似 不支持的码制{0}。 的本地化字符串。
        /// </summary>
        internal static string R1005 {
            get {
                return ResourceManager.GetString("R1005", resourceCulture);
            }
        }
        /// <summary>
        ///查找类似 No barcode recognized 的本地化字符串。
        /// </summary>
        internal static string R1006 {
            get {
                return ResourceManager.GetString("R1006", resourceCulture);
            }
        }
        /// <summary>
        ///查找类似 解析后结果： 的本地化字符串。
        /// </summary>
        internal static string R1007 {
            get {
                return ResourceManager.GetString("R1007", resourceCulture);
            }
        }
    }
}
