// Stand-in for the Mustang command line (Mustang-CLI-2.15.1.jar), which no registry here serves: --action validate --source file.pdf
// prints a validation report on standard output. The PDF part (PDFBox, Debian's libpdfbox2-java) checks that the file is a PDF with
// an embedded invoice XML (factur-x.xml, xrechnung.xml, zugferd-invoice.xml), related as /AFRelationship, and PDF/A-3 XMP metadata
// (pdfaid:part 3); the XML part checks the embedded invoice with the rules of scenarios.xml (packed into this jar). Other
// arguments (--no-notices, a "2>null" passed as argument) are ignored.
package erechnungtools;

import java.io.ByteArrayInputStream;
import java.io.File;
import java.io.InputStream;
import java.nio.charset.StandardCharsets;
import java.util.ArrayList;
import java.util.List;
import java.util.Map;
import org.apache.pdfbox.pdmodel.PDDocument;
import org.apache.pdfbox.pdmodel.PDDocumentNameDictionary;
import org.apache.pdfbox.pdmodel.PDEmbeddedFilesNameTreeNode;
import org.apache.pdfbox.pdmodel.common.PDMetadata;
import org.apache.pdfbox.pdmodel.common.filespecification.PDComplexFileSpecification;
import org.w3c.dom.Document;
import org.w3c.dom.Element;

public class Mustang {
    static final String[] INVOICE_NAMES = { "factur-x.xml", "xrechnung.xml", "zugferd-invoice.xml" };

    public static void main(String[] args) throws Exception {
        System.setProperty("org.apache.commons.logging.Log", "org.apache.commons.logging.impl.NoOpLog");
        String action = null, source = null;
        for (int i = 0; i < args.length; i++) {
            if (args[i].equals("--action")) action = args[++i];
            else if (args[i].equals("--source")) source = args[++i].replace('\\', '/');
        }
        if (!"validate".equals(action) || source == null) {
            System.err.println("Usage: --action validate --source file.pdf");
            System.exit(2);
        }
        List<String> pdfErrors = new ArrayList<>(), xmlErrors = new ArrayList<>();
        byte[] xml = null;
        String xmlName = null, profile = "";
        try (PDDocument doc = PDDocument.load(new File(source))) {
            PDDocumentNameDictionary names = doc.getDocumentCatalog().getNames();
            PDEmbeddedFilesNameTreeNode tree = names == null ? null : names.getEmbeddedFiles();
            Map<String, PDComplexFileSpecification> files = tree == null ? null : tree.getNames();
            if (files != null)
                for (PDComplexFileSpecification spec : files.values())
                    for (String n : INVOICE_NAMES)
                        if (n.equalsIgnoreCase(spec.getFilename()) && xml == null) {
                            xmlName = spec.getFilename();
                            xml = spec.getEmbeddedFile().toByteArray();
                            if (spec.getCOSObject().getDictionaryObject(org.apache.pdfbox.cos.COSName.getPDFName("AFRelationship")) == null)
                                pdfErrors.add("Die eingebettete Rechnung " + xmlName + " hat keine AFRelationship.");
                        }
            PDMetadata meta = doc.getDocumentCatalog().getMetadata();
            String xmp = meta == null ? "" : new String(meta.toByteArray(), StandardCharsets.UTF_8);
            if (!xmp.matches("(?s).*pdfaid:part(>|=\")3.*")) pdfErrors.add("Die Datei ist kein PDF/A-3 (XMP-Metadaten pdfaid:part 3 fehlen).");
        } catch (Exception e) {
            pdfErrors.add("Die Datei ist kein lesbares PDF: " + e.getMessage());
        }
        if (xml == null) xmlErrors.add("Die Datei enthält keine eingebettete Rechnung (factur-x.xml, xrechnung.xml, zugferd-invoice.xml).");
        else {
            try (InputStream in = Mustang.class.getResourceAsStream("/scenarios.xml")) {
                Rules rules = new Rules(in);
                Document invoice = Rules.parse(new ByteArrayInputStream(xml));
                Element scenario = rules.match(invoice);
                if (scenario == null) xmlErrors.add("Die eingebettete Rechnung entspricht keinem bekannten Format.");
                else {
                    profile = Rules.name(scenario);
                    for (Rules.Failure f : rules.check(scenario, invoice)) xmlErrors.add("[" + f.id + "] " + f.text);
                }
            } catch (Exception e) {
                xmlErrors.add("Die eingebettete Rechnung ist kein wohlgeformtes XML: " + e.getMessage());
            }
        }
        StringBuilder sb = new StringBuilder("<?xml version=\"1.0\" encoding=\"UTF-8\"?>\n<validation filename=\"" + Rules.escape(new File(source).getName()) + "\">\n");
        section(sb, "pdf", "", pdfErrors);
        section(sb, "xml", "<info><filename>" + Rules.escape(xmlName == null ? "" : xmlName) + "</filename><profile>" + Rules.escape(profile) + "</profile></info>", xmlErrors);
        sb.append("  <summary status=\"" + (pdfErrors.isEmpty() && xmlErrors.isEmpty() ? "valid" : "invalid") + "\"/>\n</validation>\n");
        System.out.print(sb);
    }

    static void section(StringBuilder sb, String name, String info, List<String> errors) {
        sb.append("  <" + name + ">" + info + "<messages>");
        for (String e : errors) sb.append("<error>" + Rules.escape(e) + "</error>");
        sb.append("</messages><summary status=\"" + (errors.isEmpty() ? "valid" : "invalid") + "\"/></" + name + ">\n");
    }
}
