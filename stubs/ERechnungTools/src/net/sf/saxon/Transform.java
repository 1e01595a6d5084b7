// Stand-in for the Saxon-HE command line (saxon-he-12.5.jar, net.sf.saxon.Transform), which no registry here serves: it runs the
// stylesheet with the JDK's own XSLT 1.0 processor. Arguments as 047 passes them: -s:source -xsl:stylesheet -o:output;
// paths are read as on Windows (backslash = folder separator), a relative stylesheet path against the working directory; the
// output's folder is created when missing.
package net.sf.saxon;

import java.io.File;
import javax.xml.transform.TransformerFactory;
import javax.xml.transform.stream.StreamResult;
import javax.xml.transform.stream.StreamSource;

public class Transform {
    public static void main(String[] args) throws Exception {
        String source = null, xsl = null, output = null;
        for (String a : args) {
            a = a.replace('\\', '/');
            if (a.startsWith("-s:")) source = a.substring(3);
            else if (a.startsWith("-xsl:")) xsl = a.substring(5);
            else if (a.startsWith("-o:")) output = a.substring(3);
        }
        if (source == null || xsl == null) {
            System.err.println("Usage: Transform -s:source -xsl:stylesheet [-o:output]");
            System.exit(2);
        }
        var transformer = TransformerFactory.newInstance().newTransformer(new StreamSource(new File(xsl)));
        if (output != null && new File(output).getAbsoluteFile().getParentFile() != null) new File(output).getAbsoluteFile().getParentFile().mkdirs();
        var result = output == null ? new StreamResult(System.out) : new StreamResult(new File(output));
        transformer.transform(new StreamSource(new File(source)), result);
    }
}
