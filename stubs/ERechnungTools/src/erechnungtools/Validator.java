// Stand-in for the KoSIT validator command line (validationtool-1.5.0-standalone.jar), which no registry here serves. Arguments as
// 047 passes them: -r repository -s scenarios.xml [-h] -o outputFolder file…; for each file it writes <name>-report.xml (VARL: the
// matched scenario or noScenarioMatched, each broken rule as a message, assessment accept/reject) and, with -h, <name>-report.html.
// Spaces of the file name are written as %20, as the validator names its reports after the file's URI. Paths are read as on
// Windows (backslash = folder separator); the output folder is created when missing.
package erechnungtools;

import java.io.File;
import java.io.FileInputStream;
import java.io.InputStream;
import java.nio.charset.StandardCharsets;
import java.nio.file.Files;
import java.util.ArrayList;
import java.util.List;
import org.w3c.dom.Document;
import org.w3c.dom.Element;

public class Validator {
    static final String VARL = "http://www.xoev.de/de/validator/varl/1";

    public static void main(String[] args) throws Exception {
        String repository = ".", scenarios = null, output = ".";
        boolean html = false;
        List<String> files = new ArrayList<>();
        for (int i = 0; i < args.length; i++) args[i] = args[i].replace('\\', '/');
        for (int i = 0; i < args.length; i++) {
            switch (args[i]) {
                case "-r": repository = args[++i]; break;
                case "-s": scenarios = args[++i]; break;
                case "-o": output = args[++i]; break;
                case "-h": html = true; break;
                default: files.add(args[i]);
            }
        }
        if (scenarios == null || files.isEmpty()) {
            System.err.println("Usage: -s scenarios.xml [-r repository] [-o output] [-h] file...");
            System.exit(2);
        }
        File scenarioFile = new File(scenarios);
        if (!scenarioFile.exists()) scenarioFile = new File(repository, scenarios);
        Rules rules;
        try (InputStream in = new FileInputStream(scenarioFile)) { rules = new Rules(in); }
        new File(output).mkdirs();
        int rejected = 0;
        for (String f : files) {
            File input = new File(f);
            String base = input.getName().replaceFirst("\\.[^.]*$", "").replace(" ", "%20");
            String scenarioName = null, error = null;
            List<Rules.Failure> failures = new ArrayList<>();
            try {
                Document invoice = Rules.parse(input);
                Element scenario = rules.match(invoice);
                if (scenario != null) { scenarioName = Rules.name(scenario); failures = rules.check(scenario, invoice); }
            } catch (Exception e) {
                error = "Die Datei ist kein wohlgeformtes XML: " + e.getMessage();
            }
            boolean valid = scenarioName != null && failures.isEmpty();
            if (!valid) rejected++;
            Files.write(new File(output, base + "-report.xml").toPath(), report(input, scenarioName, failures, error, valid).getBytes(StandardCharsets.UTF_8));
            if (html) Files.write(new File(output, base + "-report.html").toPath(), html(input, scenarioName, failures, error, valid).getBytes(StandardCharsets.UTF_8));
            System.out.println(input.getName() + ": " + (valid ? "accepted" : "rejected"));
        }
        System.exit(rejected);
    }

    static String report(File input, String scenario, List<Rules.Failure> failures, String error, boolean valid) {
        StringBuilder sb = new StringBuilder("<?xml version=\"1.0\" encoding=\"UTF-8\"?>\n");
        sb.append("<rep:report xmlns:rep=\"" + VARL + "\" xmlns:s=\"" + Rules.SCENARIOS_NS + "\" valid=\"" + valid + "\">\n");
        sb.append("  <rep:documentIdentification><rep:documentReference>" + Rules.escape(input.getName()) + "</rep:documentReference></rep:documentIdentification>\n");
        if (scenario == null) {
            sb.append("  <rep:noScenarioMatched>");
            if (error != null) sb.append("<rep:message level=\"error\">" + Rules.escape(error) + "</rep:message>");
            sb.append("</rep:noScenarioMatched>\n");
        } else {
            sb.append("  <rep:scenarioMatched>\n    <s:scenario><s:name>" + Rules.escape(scenario) + "</s:name></s:scenario>\n");
            sb.append("    <rep:validationStepResult id=\"val-sch.1\" valid=\"" + failures.isEmpty() + "\">\n");
            for (Rules.Failure x : failures)
                sb.append("      <rep:message id=\"" + Rules.escape(x.id) + "\" code=\"" + Rules.escape(x.id) + "\" level=\"error\">" + Rules.escape(x.text) + "</rep:message>\n");
            sb.append("    </rep:validationStepResult>\n  </rep:scenarioMatched>\n");
        }
        sb.append("  <rep:assessment>" + (valid ? "<rep:accept/>" : "<rep:reject/>") + "</rep:assessment>\n</rep:report>\n");
        return sb.toString();
    }

    static String html(File input, String scenario, List<Rules.Failure> failures, String error, boolean valid) {
        StringBuilder sb = new StringBuilder("<!DOCTYPE html>\n<html><head><meta charset=\"UTF-8\"><title>Prüfbericht " + Rules.escape(input.getName()) + "</title></head><body>\n");
        sb.append("<h1>Prüfbericht</h1>\n<p>Datei: " + Rules.escape(input.getName()) + "</p>\n");
        sb.append("<p>Szenario: " + (scenario == null ? "kein passendes Szenario" : Rules.escape(scenario)) + "</p>\n");
        sb.append("<p>Bewertung: " + (valid ? "annehmen" : "abweisen") + "</p>\n<ul>\n");
        if (error != null) sb.append("<li>" + Rules.escape(error) + "</li>\n");
        for (Rules.Failure x : failures) sb.append("<li>[" + Rules.escape(x.id) + "] " + Rules.escape(x.text) + "</li>\n");
        return sb.append("</ul>\n</body></html>\n").toString();
    }
}
