// Stand-in for the chart renderer the site loaded, which is not part of this code. It draws the
// <graph> XML that the page methods answer as plain bars: name, value, colour and tool text. It reads
// up to the first </graph>; a bar whose link is j-function-argument calls that function with the
// argument when the page has it.
function RenderChart(sXml, target) {
    var nEnd = sXml.indexOf('</graph>');
    var graph = $($.parseXML(nEnd < 0 ? sXml : sXml.substring(0, nEnd + 8))).find('graph');
    var sets = graph.find('set'), max = 0;
    sets.each(function () { max = Math.max(max, parseFloat($(this).attr('value')) || 0); });
    var chart = $('<div class="chart"></div>').append($('<div class="chart-caption"></div>').text(graph.attr('xAxisName') || ''));
    sets.each(function () {
        var set = $(this), value = parseFloat(set.attr('value')) || 0;
        var color = set.attr('color') || '888888';
        var bar = $('<div class="chart-bar" style="display: inline-block; vertical-align: bottom; margin: 2px 6px; text-align: center;"></div>')
            .attr('title', set.attr('toolText'))
            .append($('<div class="chart-value"></div>').text(set.attr('value')))
            .append($('<div></div>').css({ width: '30px', margin: 'auto', height: (max > 0 ? 100 * value / max : 0) + 'px', background: /^[0-9a-f]{6}$/i.test(color) ? '#' + color : color }))
            .append($('<div class="chart-name"></div>').text(set.attr('name') || ''));
        var link = /^j-([^-]+)-(.*)$/.exec(set.attr('link') || '');
        if (link) {
            bar.css('cursor', 'pointer').click(function () {
                if (typeof window[link[1]] === 'function') window[link[1]](link[2]);
            });
        }
        chart.append(bar);
    });
    $(target).empty().append(chart);
}
