// Stand-in code shared by the KoSIT validator and Mustang stand-ins (stubs/ERechnungTools, see README): finds the scenario of an
// invoice in scenarios.xml (its <match> XPath) and checks the invoice against the scenario's <assert> rules (XPath tests on the
// invoice's root element), as the validator's schematron step does.
package erechnungtools;

import java.io.File;
import java.io.InputStream;
import java.util.ArrayList;
import java.util.HashMap;
import java.util.Iterator;
import java.util.List;
import java.util.Map;
import javax.xml.XMLConstants;
import javax.xml.namespace.NamespaceContext;
import javax.xml.parsers.DocumentBuilderFactory;
import javax.xml.xpath.XPath;
import javax.xml.xpath.XPathConstants;
import javax.xml.xpath.XPathFactory;
import org.w3c.dom.Document;
import org.w3c.dom.Element;
import org.w3c.dom.Node;
import org.w3c.dom.NodeList;

public class Rules {
    public static final String SCENARIOS_NS = "http://www.xoev.de/de/validator/framework/1/scenarios";

    /** One failed rule: its id and text. */
    public static class Failure {
        public final String id, text;
        Failure(String id, String text) { this.id = id; this.text = text; }
    }

    private final Document scenarios;
    private final XPath xpath;

    public Rules(InputStream scenariosXml) throws Exception {
        scenarios = parse(scenariosXml);
        Map<String, String> ns = new HashMap<>();
        NodeList decl = scenarios.getElementsByTagNameNS(SCENARIOS_NS, "namespace");
        for (int i = 0; i < decl.getLength(); i++) {
            Element e = (Element) decl.item(i);
            ns.put(e.getAttribute("prefix"), e.getTextContent().trim());
        }
        xpath = XPathFactory.newInstance().newXPath();
        xpath.setNamespaceContext(new NamespaceContext() {
            public String getNamespaceURI(String prefix) { return ns.getOrDefault(prefix, XMLConstants.NULL_NS_URI); }
            public String getPrefix(String uri) { return null; }
            public Iterator<String> getPrefixes(String uri) { return null; }
        });
    }

    public static Document parse(InputStream in) throws Exception {
        DocumentBuilderFactory f = DocumentBuilderFactory.newInstance();
        f.setNamespaceAware(true);
        return f.newDocumentBuilder().parse(in);
    }

    public static Document parse(File file) throws Exception {
        try (InputStream in = new java.io.FileInputStream(file)) { return parse(in); }
    }

    /** The first scenario whose match holds for the invoice, or null. */
    public Element match(Document invoice) throws Exception {
        NodeList list = scenarios.getElementsByTagNameNS(SCENARIOS_NS, "scenario");
        for (int i = 0; i < list.getLength(); i++) {
            Element s = (Element) list.item(i);
            if ((Boolean) xpath.evaluate(child(s, "match").getTextContent().trim(), invoice, XPathConstants.BOOLEAN)) return s;
        }
        return null;
    }

    /** The rules of the scenario that the invoice breaks. */
    public List<Failure> check(Element scenario, Document invoice) throws Exception {
        List<Failure> failures = new ArrayList<>();
        NodeList asserts = scenario.getElementsByTagNameNS(SCENARIOS_NS, "assert");
        for (int i = 0; i < asserts.getLength(); i++) {
            Element a = (Element) asserts.item(i);
            if (!(Boolean) xpath.evaluate(a.getAttribute("test"), invoice.getDocumentElement(), XPathConstants.BOOLEAN))
                failures.add(new Failure(a.getAttribute("id"), a.getTextContent().trim()));
        }
        return failures;
    }

    public static Element child(Element parent, String localName) {
        for (Node n = parent.getFirstChild(); n != null; n = n.getNextSibling())
            if (n instanceof Element && localName.equals(n.getLocalName())) return (Element) n;
        return null;
    }

    public static String name(Element scenario) { return child(scenario, "name").getTextContent().trim(); }

    public static String escape(String s) {
        return s.replace("&", "&amp;").replace("<", "&lt;").replace(">", "&gt;").replace("\"", "&quot;");
    }
}
