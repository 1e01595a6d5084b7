using System.Net.Http;

namespace AbgleichVelvelor.Lib {
    [System.CodeDom.Compiler.GeneratedCodeAttribute("NJsonSchema", "14.0.8.0 (NJsonSchema v11.0.1.0 (Newtonsoft.Json v13.0.0.0))")]
    public enum ProjektItemType {

        _0 = 0,

        _1 = 1,

        _2 = 2,
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("NJsonSchema", "14.0.8.0 (NJsonSchema v11.0.1.0 (Newtonsoft.Json v13.0.0.0))")]
    public enum ZeitArt {

        _1 = 1,

        _2 = 2,

        _3 = 3,

        _4 = 4,
    }
}
