namespace CustomControls {
    #region Using Directives

    using System.Drawing;

    #endregion

    // 此类是由 StronglyTypedResourceBuilder
    // 类通过类似于 ResGen 或 Visual Studio 的工具自动生成的。
    // 若要添加或移除成员，请编辑 .ResX 文件，然后重新运行 ResGen
    // (以 /str 作为命令选项)，或重新生成 VS 项目。
    /// <summary>
    ///   一个强类型的资源类，用于查找本地化的字符串等。
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder"
         , "2.0.0.0"), global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    internal class Resource {
        private static global::System.Resources.ResourceManager resourceMan;

        private static global::System.Globalization.CultureInfo resourceCulture;

        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance"
          , "CA1811:AvoidUncalledPrivateCode")]
        internal Resource() {
        }
        /// <summary>
        ///   返回此类使用的缓存的 ResourceManager 实例。
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get;
        }

        /// <summary>
        ///   使用此强类型资源类，为所有资源查找
        ///   重写当前线程的 CurrentUICulture 属性。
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

        ///   查找类似 (System.Drawing.Bitmap) 的 System.Drawing.Bitmap 类型的本地化资源。
        internal static global::System.Drawing.Bitmap C_center {
            get;
        }

        /// <summary>
        ///   查找类似 (Bitmap) 的 System.Drawing.Bitmap 类型的本地化资源。
        /// </summary>
        internal static global::System.Drawing.Bitmap C_left {
            get;
        }

        /// <summary>
        ///   查找类似 (Bitmap) 的 System.Drawing.Bitmap 类型的本地化资源。
        /// </summary>
        internal static global::System.Drawing.Bitmap C_right {
            get;
        }

        /// <summary>
        ///   查找类似 (Bitmap) 的 System.Drawing.Bitmap 类型的本地化资源。
        /// </summary>
        internal static global::System.Drawing.Bitmap C_rightover {
            get;
        }

        /// <summary>
        ///   查找类似 (Bitmap) 的 System.Drawing.Bitmap 类型的本地化资源。
        /// </summary>
        internal static global::System.Drawing.Bitmap downarrow {
            get;
        }

        /// <summary>
        ///   查找类似 (Bitmap) 的 System.Drawing.Bitmap 类型的本地化资源。
        /// </summary>
        internal static global::System.Drawing.Bitmap hLeftArrow {
            get;
        }

        /// <summary>
        ///   查找类似 (System.Drawing.Bitmap) 的 System.Drawing.Bitmap 类型的本地化资源。
        /// </summary>
        internal static global::System.Drawing.Bitmap hRightArrow {
            get;
        }

        /// <summary>
        ///   查找类似 (System.Drawing.Bitmap) 的 System.Drawing.Bitmap 类型的本地化资源。
        /// </summary>
        internal static global::System.Drawing.Bitmap hThumbBottom {
            get;
        }

        /// <summary>
        ///   查找类似 (System.Drawing.Bitmap) 的 System.Drawing.Bitmap 类型的本地化资源。
        /// </summary>
        internal static global::System.Drawing.Bitmap hThumbSpan {
            get;
        }

        /// <summary>
        ///   查找类似 (System.Drawing.Bitmap) 的 System.Drawing.Bitmap 类型的本地化资源。
        /// </summary>
        internal static global::System.Drawing.Bitmap hThumbTop {
            get;
        }

        /// <summary>
        ///   查找类似 (System.Drawing.Bitmap) 的 System.Drawing.Bitmap 类型的本地化资源。
        /// </summary>
        internal static global::System.Drawing.Bitmap hTrackBottom {
            get;
        }

        /// <summary>
        ///   查找类似 (System.Drawing.Bitmap) 的 System.Drawing.Bitmap 类型的本地化资源。
        /// </summary>
        internal static global::System.Drawing.Bitmap hTrackSpan {
            get;
        }

        /// <summary>
        ///   查找类似 (System.Drawing.Bitmap) 的 System.Drawing.Bitmap 类型的本地化资源。
        /// </summary>
        internal static global::System.Drawing.Bitmap hTrackTop {
            get;
        }

        /// <summary>
        ///   查找类似 (Bitmap) 的 System.Drawing.Bitmap 类型的本地化资源。
        /// </summary>
        internal static global::System.Drawing.Bitmap r_combo {
            get;
        }

        /// <summary>
        ///   查找类似 (Bitmap) 的 System.Drawing.Bitmap 类型的本地化资源。
        /// </summary>
        internal static global::System.Drawing.Bitmap r_combo_over {
            get;
        }

        /// <summary>
        ///   查找类似 (Bitmap) 的 System.Drawing.Bitmap 类型的本地化资源。
        /// </summary>
        internal static global::System.Drawing.Bitmap T_center {
            get;
        }

        /// <summary>
        ///   查找类似 (Bitmap) 的 System.Drawing.Bitmap 类型的本地化资源。
        /// </summary>
        internal static global::System.Drawing.Bitmap T_left {
            get;
        }

        /// <summary>
        ///   查找类似 (Bitmap) 的 System.Drawing.Bitmap 类型的本地化资源。
        /// </summary>
        internal static global::System.Drawing.Bitmap T_right {
            get;
        }

        /// <summary>
        ///   查找类似 (Bitmap) 的 System.Drawing.Bitmap 类型的本地化资源。
        /// </summary>
        internal static global::System.Drawing.Bitmap ThumbBottom {
            get;
        }

        /// <summary>
        ///   查找类似 (Bitmap) 的 System.Drawing.Bitmap 类型的本地化资源。
        /// </summary>
        internal static global::System.Drawing.Bitmap ThumbMiddle {
            get;
        }

        ///   查找类似 (System.Drawing.Bitmap) 的 System.Drawing.Bitmap 类型的本地化资源。
        internal static global::System.Drawing.Bitmap ThumbSpanBottom {
            get;
        }

        ///   查找类似 (System.Drawing.Bitmap) 的 System.Drawing.Bitmap 类型的本地化资源。
        internal static global::System.Drawing.Bitmap ThumbSpanTop {
            get;
        }

        /// <summary>
        ///   查找类似 (Bitmap) 的 System.Drawing.Bitmap 类型的本地化资源。
        /// </summary>
        internal static global::System.Drawing.Bitmap ThumbTop {
            get;
        }

        /// <summary>
        ///   查找类似 (Bitmap) 的 System.Drawing.Bitmap 类型的本地化资源。
        /// </summary>
        internal static global::System.Drawing.Bitmap uparrow {
            get;
        }

        /// <summary>
        ///   查找类似 (System.Drawing.Bitmap) 的 System.Drawing.Bitmap 类型的本地化资源。
        /// </summary>
        internal static global::System.Drawing.Bitmap vDownArrow {
            get;
        }

        /// <summary>
        ///   查找类似 (System.Drawing.Bitmap) 的 System.Drawing.Bitmap 类型的本地化资源。
        /// </summary>
        internal static global::System.Drawing.Bitmap vThumbBottom {
            get;
        }

        /// <summary>
        ///   查找类似 (System.Drawing.Bitmap) 的 System.Drawing.Bitmap 类型的本地化资源。
        /// </summary>
        internal static global::System.Drawing.Bitmap vThumbSpan {
            get;
        }

        /// <summary>
        ///   查找类似 (System.Drawing.Bitmap) 的 System.Drawing.Bitmap 类型的本地化资源。
        /// </summary>
        internal static global::System.Drawing.Bitmap vThumbTop {
            get;
        }

        /// <summary>
        ///   查找类似 (System.Drawing.Bitmap) 的 System.Drawing.Bitmap 类型的本地化资源。
        /// </summary>
        internal static global::System.Drawing.Bitmap vTrackBottom {
            get;
        }

        /// <summary>
        ///   查找类似 (System.Drawing.Bitmap) 的 System.Drawing.Bitmap 类型的本地化资源。
        /// </summary>
        internal static global::System.Drawing.Bitmap vTrackSpan {
            get;
        }

        /// <summary>
        ///   查找类似 (System.Drawing.Bitmap) 的 System.Drawing.Bitmap 类型的本地化资源。
        /// </summary>
        internal static global::System.Drawing.Bitmap vTrackTop {
            get;
        }

        /// <summary>
        ///   查找类似 (Bitmap) 的 System.Drawing.Bitmap 类型的本地化资源。
        /// </summary>
        internal static global::System.Drawing.Bitmap vUpArrow {
            get;
        }
    }
}
