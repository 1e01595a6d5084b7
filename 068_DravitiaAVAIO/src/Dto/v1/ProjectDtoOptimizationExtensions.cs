/*
 * Strips long texts from a project DTO in place to shrink its serialized size. OptimizeForSize
 * walks each element that RecursiveElements yields. OptimizeElementForSize clears plain and HTML
 * long texts, as the options request, on positions and their sub descriptions, on note texts and
 * on execution description blocks. Any other element kind is left as it is.
 */
using Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents;
using Dravitia.AVA.IO.Dto.v1.Interfaces;
using System;
using System.Linq;

namespace Dravitia.AVA.IO.Dto.v1
{
    public static class ProjectDtoOptimizationExtensions
    {
        public static void OptimizeForSize(this ProjectDto project, OptimizationOptions optimizationOptions)
        {
            if (project == null)
            {
                throw new ArgumentNullException(nameof(project));
            }

            foreach (IElementDto element in project.RecursiveElements())
            {
                element.OptimizeElementForSize(optimizationOptions);
            }
        }

        private static void OptimizeElementForSize(this IElementDto element, OptimizationOptions optimizationOptions)
        {
            // Only these three element kinds hold long texts here, so a
            // ServiceSpecificationGroupDto matches no case and stays unchanged.
            switch (element)
            {
                case PositionDto positionDto:
                    // Each flag clears only its own kind of text. For example, with
                    // RemovePlainTextLongTexts true and RemoveHtmlLongTexts false, LongText
                    // becomes null and HtmlLongText keeps its value.
                    positionDto.LongText = optimizationOptions.RemovePlainTextLongTexts ? null : positionDto.LongText;
                    positionDto.HtmlLongText = optimizationOptions.RemoveHtmlLongTexts ? null : positionDto.HtmlLongText;

                    // The null-conditional check skips a null or empty sub description list.
                    if (positionDto.SubDescriptions?.Any() ?? false)
                    {
                        foreach (SubDescriptionDto subDescriptionDto in positionDto.SubDescriptions)
                        {
                            subDescriptionDto.LongText = optimizationOptions.RemovePlainTextLongTexts ? null : subDescriptionDto.LongText;
                            subDescriptionDto.HtmlLongText = optimizationOptions.RemoveHtmlLongTexts ? null : subDescriptionDto.HtmlLongText;
                        }
                    }
                    break;
                case NoteTextDto noteTextDto:
                    noteTextDto.LongText = optimizationOptions.RemovePlainTextLongTexts ? null : noteTextDto.LongText;
                    noteTextDto.HtmlLongText = optimizationOptions.RemoveHtmlLongTexts ? null : noteTextDto.HtmlLongText;
                    break;
                case ExecutionDescriptionDto executionDescriptionDto:
                    // Execution descriptions keep their text in NoteTextDto blocks, and these are
                    // cleared the same way.
                    if (executionDescriptionDto.Blocks?.Any() ?? false)
                    {
                        foreach (NoteTextDto block in executionDescriptionDto.Blocks)
                        {
                            block.LongText = optimizationOptions.RemovePlainTextLongTexts ? null : block.LongText;
                            block.HtmlLongText = optimizationOptions.RemoveHtmlLongTexts ? null : block.HtmlLongText;
                        }
                    }
                    break;
            }
        }
    }
}
